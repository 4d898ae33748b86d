/*
 * Reads fields by column name rather than by ordinal. Each typed getter is paired with a
 * GetNullable variant whose return type can hold null, so callers can pick between a plain value
 * and a null-aware read.
 */
using System;

namespace BelriBex.Shared.DataAccess
{
	public interface INullableReader
	{
		bool GetBoolean(string fieldName);
		bool? GetNullableBoolean(string fieldName);

		byte GetByte(string fieldName);
		byte? GetNullableByte(string fieldName);

		/// <summary>
		/// Parameters follow IDataRecord.GetBytes, with the field addressed by name; reads can come
		/// in chunks through fieldOffset.
		/// </summary>
		long GetBytes(string fieldName, long fieldOffset, byte[] buffer, int bufferOffset, int length);

		char GetChar(string fieldName);
		char? GetNullableChar(string fieldName);

		/// <summary>
		/// Same chunked pattern as GetBytes, for characters.
		/// </summary>
		long GetChars(string fieldName, long fieldOffset, char[] buffer, int bufferOffset, int length);

		DateTime GetDateTime(string fieldName);
		DateTime? GetNullableDateTime(string fieldName);

		decimal GetDecimal(string fieldName);
		decimal? GetNullableDecimal(string fieldName);

		double GetDouble(string fieldName);
		double? GetNullableDouble(string fieldName);

		float GetFloat(string fieldName);
		float? GetNullableFloat(string fieldName);

		Guid GetGuid(string fieldName);
		Guid? GetNullableGuid(string fieldName);

		short GetInt16(string fieldName);
		short? GetNullableInt16(string fieldName);

		int GetInt32(string fieldName);
		int? GetNullableInt32(string fieldName);

		long GetInt64(string fieldName);
		long? GetNullableInt64(string fieldName);

		string GetString(string fieldName);
		/// <summary>
		/// String is already nullable, so this variant keeps the plain string return type.
		/// </summary>
		string GetNullableString(string fieldName);

		object GetValue(string fieldName);
		/// <summary>
		/// Object-typed counterpart of the paired getters, for fields of any type.
		/// </summary>
		object GetNullableValue(string fieldName);

		/// <summary>
		/// Lets a caller test for a database null before using a non-nullable getter.
		/// </summary>
		bool IsDBNull(string fieldName);

		object this[string fieldName] { get; }
		Type GetFieldType(string fieldName);
		string GetDataTypeName(string fieldName);
	}
}
