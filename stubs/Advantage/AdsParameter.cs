// Stand-in for the Advantage .NET Data Provider's AdsParameter and AdsParameterCollection: a name and a
// value that AdsCommand binds to the placeholders of its SQL. Written for this program from its callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace Advantage.Data.Provider
{
    public sealed class AdsParameter : DbParameter
    {
        public AdsParameter()
        {
        }

        public AdsParameter(string parameterName, object value)
        {
            ParameterName = parameterName;
            Value = value;
        }

        public override DbType DbType { get; set; }
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; } = "";
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get; set; }

        public override void ResetDbType()
        {
            DbType = DbType.String;
        }
    }

    /// <summary>Names match without their @ or : prefix and ignoring case, as the SQL markers are matched.</summary>
    public sealed class AdsParameterCollection : DbParameterCollection
    {
        private readonly List<AdsParameter> _items = new List<AdsParameter>();

        public AdsParameter Add(string parameterName, object value)
        {
            var p = new AdsParameter(parameterName, value);
            _items.Add(p);
            return p;
        }

        /// <summary>A parameter with no value yet (bound as NULL until one is set).</summary>
        public AdsParameter Add(string parameterName, DbType dbType)
        {
            var p = new AdsParameter { ParameterName = parameterName, DbType = dbType };
            _items.Add(p);
            return p;
        }

        public override int Add(object value)
        {
            _items.Add((AdsParameter)value);
            return _items.Count - 1;
        }

        public override int Count
        {
            get { return _items.Count; }
        }

        public override object SyncRoot
        {
            get { return ((ICollection)_items).SyncRoot; }
        }

        public override void AddRange(Array values)
        {
            foreach (object v in values) Add(v);
        }

        public override void Clear()
        {
            _items.Clear();
        }

        public override bool Contains(object value)
        {
            return _items.Contains(value as AdsParameter);
        }

        public override bool Contains(string value)
        {
            return IndexOf(value) >= 0;
        }

        public override void CopyTo(Array array, int index)
        {
            ((ICollection)_items).CopyTo(array, index);
        }

        public override IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }

        public override int IndexOf(object value)
        {
            return _items.IndexOf(value as AdsParameter);
        }

        public override int IndexOf(string parameterName)
        {
            string bare = Bare(parameterName);
            return _items.FindIndex(p => string.Equals(Bare(p.ParameterName), bare, StringComparison.OrdinalIgnoreCase));
        }

        public override void Insert(int index, object value)
        {
            _items.Insert(index, (AdsParameter)value);
        }

        public override void Remove(object value)
        {
            _items.Remove(value as AdsParameter);
        }

        public override void RemoveAt(int index)
        {
            _items.RemoveAt(index);
        }

        public override void RemoveAt(string parameterName)
        {
            RemoveAt(IndexOf(parameterName));
        }

        protected override DbParameter GetParameter(int index)
        {
            return _items[index];
        }

        protected override DbParameter GetParameter(string parameterName)
        {
            int i = IndexOf(parameterName);
            if (i < 0) throw new IndexOutOfRangeException("No parameter named " + parameterName + ".");
            return _items[i];
        }

        protected override void SetParameter(int index, DbParameter value)
        {
            _items[index] = (AdsParameter)value;
        }

        protected override void SetParameter(string parameterName, DbParameter value)
        {
            SetParameter(IndexOf(parameterName), value);
        }

        internal static string Bare(string name)
        {
            return (name ?? "").TrimStart('@', ':');
        }
    }
}
