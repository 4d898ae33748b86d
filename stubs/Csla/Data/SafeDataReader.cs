// Stand-in for CSLA .NET's Csla.Data.SafeDataReader: a data reader that gives the type's default
// (an empty string, 0, False, Date.MinValue, Guid.Empty, Nothing) where the column is null, plus
// GetGuidString for GUIDs stored as text. Written for this program from its callers.
using System;
using System.Data;

namespace Csla.Data
{
    public class SafeDataReader : IDataReader
    {
        private readonly IDataReader _reader;

        public SafeDataReader(IDataReader dataReader)
        {
            _reader = dataReader;
        }

        private T Safe<T>(int i, Func<int, T> get)
        {
            return _reader.IsDBNull(i) ? default(T) : get(i);
        }

        public object this[int i] { get { return GetValue(i); } }
        public object this[string name] { get { return GetValue(_reader.GetOrdinal(name)); } }

        public object GetValue(int i) { return Safe(i, _reader.GetValue); }
        public object GetValue(string name) { return GetValue(_reader.GetOrdinal(name)); }

        public string GetString(int i) { return Safe(i, _reader.GetString) ?? ""; }
        public string GetString(string name) { return GetString(_reader.GetOrdinal(name)); }

        public int GetInt32(int i) { return Safe(i, _reader.GetInt32); }
        public int GetInt32(string name) { return GetInt32(_reader.GetOrdinal(name)); }

        public DateTime GetDateTime(int i) { return Safe(i, _reader.GetDateTime); }
        public DateTime GetDateTime(string name) { return GetDateTime(_reader.GetOrdinal(name)); }

        public decimal GetDecimal(int i) { return Safe(i, _reader.GetDecimal); }
        public decimal GetDecimal(string name) { return GetDecimal(_reader.GetOrdinal(name)); }

        public float GetFloat(int i) { return Safe(i, _reader.GetFloat); }
        public float GetFloat(string name) { return GetFloat(_reader.GetOrdinal(name)); }

        public bool GetBoolean(int i) { return Safe(i, _reader.GetBoolean); }
        public bool GetBoolean(string name) { return GetBoolean(_reader.GetOrdinal(name)); }

        public byte GetByte(int i) { return Safe(i, _reader.GetByte); }
        public byte GetByte(string name) { return GetByte(_reader.GetOrdinal(name)); }

        /// <summary>A GUID column, or a GUID kept as text; Guid.Empty for a null or empty value.</summary>
        public Guid GetGuidString(string name)
        {
            object value = GetValue(name);
            if (value is Guid)
                return (Guid)value;
            string text = Convert.ToString(value);
            return string.IsNullOrEmpty(text) ? Guid.Empty : new Guid(text);
        }

        public bool Read() { return _reader.Read(); }
        public void Close() { _reader.Close(); }
        public bool IsClosed { get { return _reader.IsClosed; } }
        public void Dispose() { _reader.Dispose(); }

        // The rest of IDataReader, handed to the wrapped reader.
        bool IDataRecord.IsDBNull(int i) { return _reader.IsDBNull(i); }
        int IDataRecord.FieldCount { get { return _reader.FieldCount; } }
        string IDataRecord.GetName(int i) { return _reader.GetName(i); }
        int IDataRecord.GetOrdinal(string name) { return _reader.GetOrdinal(name); }
        string IDataRecord.GetDataTypeName(int i) { return _reader.GetDataTypeName(i); }
        Type IDataRecord.GetFieldType(int i) { return _reader.GetFieldType(i); }
        int IDataRecord.GetValues(object[] values) { return _reader.GetValues(values); }
        char IDataRecord.GetChar(int i) { return Safe(i, _reader.GetChar); }
        short IDataRecord.GetInt16(int i) { return Safe(i, _reader.GetInt16); }
        long IDataRecord.GetInt64(int i) { return Safe(i, _reader.GetInt64); }
        double IDataRecord.GetDouble(int i) { return Safe(i, _reader.GetDouble); }
        Guid IDataRecord.GetGuid(int i) { return Safe(i, _reader.GetGuid); }
        long IDataRecord.GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length) { return _reader.GetBytes(i, fieldOffset, buffer, bufferoffset, length); }
        long IDataRecord.GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length) { return _reader.GetChars(i, fieldoffset, buffer, bufferoffset, length); }
        IDataReader IDataRecord.GetData(int i) { return _reader.GetData(i); }
        DataTable IDataReader.GetSchemaTable() { return _reader.GetSchemaTable(); }
        bool IDataReader.NextResult() { return _reader.NextResult(); }
        int IDataReader.Depth { get { return _reader.Depth; } }
        int IDataReader.RecordsAffected { get { return _reader.RecordsAffected; } }
    }
}
