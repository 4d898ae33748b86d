using System;
using System.Data;

namespace BelriBex.Shared.DataAccess
{
	/// <summary>
	/// Wraps a data reader for access by column name: the plain getters read a value, the
	/// Nullable getters give null for a database null.
	/// </summary>
	public class NullableDataReader : INullableReader
	{
		private readonly IDataReader _reader;

		public NullableDataReader(IDataReader reader)
		{
			_reader = reader;
		}

		public bool Read() { return _reader.Read(); }
		public void Close() { _reader.Close(); }
		public int FieldCount { get { return _reader.FieldCount; } }
		public string GetName(int i) { return _reader.GetName(i); }
		public object this[int i] { get { return _reader[i]; } }
		public object this[string fieldName] { get { return _reader[fieldName]; } }

		private int Ordinal(string fieldName) { return _reader.GetOrdinal(fieldName); }

		private T? Nullable<T>(string fieldName, Func<int, T> get) where T : struct
		{
			int i = Ordinal(fieldName);
			return _reader.IsDBNull(i) ? (T?)null : get(i);
		}

		public bool GetBoolean(string fieldName) { return _reader.GetBoolean(Ordinal(fieldName)); }
		public bool? GetNullableBoolean(string fieldName) { return Nullable(fieldName, _reader.GetBoolean); }
		public byte GetByte(string fieldName) { return _reader.GetByte(Ordinal(fieldName)); }
		public byte? GetNullableByte(string fieldName) { return Nullable(fieldName, _reader.GetByte); }

		public long GetBytes(string fieldName, long fieldOffset, byte[] buffer, int bufferOffset, int length)
		{
			return _reader.GetBytes(Ordinal(fieldName), fieldOffset, buffer, bufferOffset, length);
		}

		public char GetChar(string fieldName) { return _reader.GetChar(Ordinal(fieldName)); }
		public char? GetNullableChar(string fieldName) { return Nullable(fieldName, _reader.GetChar); }

		public long GetChars(string fieldName, long fieldOffset, char[] buffer, int bufferOffset, int length)
		{
			return _reader.GetChars(Ordinal(fieldName), fieldOffset, buffer, bufferOffset, length);
		}

		public DateTime GetDateTime(string fieldName) { return _reader.GetDateTime(Ordinal(fieldName)); }
		public DateTime? GetNullableDateTime(string fieldName) { return Nullable(fieldName, _reader.GetDateTime); }
		public decimal GetDecimal(string fieldName) { return _reader.GetDecimal(Ordinal(fieldName)); }
		public decimal? GetNullableDecimal(string fieldName) { return Nullable(fieldName, _reader.GetDecimal); }
		public double GetDouble(string fieldName) { return _reader.GetDouble(Ordinal(fieldName)); }
		public double? GetNullableDouble(string fieldName) { return Nullable(fieldName, _reader.GetDouble); }
		public float GetFloat(string fieldName) { return _reader.GetFloat(Ordinal(fieldName)); }
		public float? GetNullableFloat(string fieldName) { return Nullable(fieldName, _reader.GetFloat); }
		public Guid GetGuid(string fieldName) { return _reader.GetGuid(Ordinal(fieldName)); }
		public Guid? GetNullableGuid(string fieldName) { return Nullable(fieldName, _reader.GetGuid); }
		public short GetInt16(string fieldName) { return _reader.GetInt16(Ordinal(fieldName)); }
		public short? GetNullableInt16(string fieldName) { return Nullable(fieldName, _reader.GetInt16); }
		public int GetInt32(string fieldName) { return Convert.ToInt32(_reader.GetValue(Ordinal(fieldName))); }
		public int? GetNullableInt32(string fieldName) { return Nullable(fieldName, i => Convert.ToInt32(_reader.GetValue(i))); }
		public long GetInt64(string fieldName) { return _reader.GetInt64(Ordinal(fieldName)); }
		public long? GetNullableInt64(string fieldName) { return Nullable(fieldName, _reader.GetInt64); }

		/// <summary>
		/// A database null reads as an empty string.
		/// </summary>
		public string GetString(string fieldName) { return GetNullableString(fieldName) ?? string.Empty; }

		public string GetNullableString(string fieldName)
		{
			int i = Ordinal(fieldName);
			return _reader.IsDBNull(i) ? null : Convert.ToString(_reader.GetValue(i));
		}

		public object GetValue(string fieldName) { return _reader.GetValue(Ordinal(fieldName)); }

		public object GetNullableValue(string fieldName)
		{
			int i = Ordinal(fieldName);
			return _reader.IsDBNull(i) ? null : _reader.GetValue(i);
		}

		public bool IsDBNull(string fieldName) { return _reader.IsDBNull(Ordinal(fieldName)); }
		public Type GetFieldType(string fieldName) { return _reader.GetFieldType(Ordinal(fieldName)); }
		public string GetDataTypeName(string fieldName) { return _reader.GetDataTypeName(Ordinal(fieldName)); }
	}
}
