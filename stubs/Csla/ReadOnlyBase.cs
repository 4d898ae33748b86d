// Stand-in for CSLA .NET's Csla.ReadOnlyBase(Of T): a read-only business object whose identity is
// the value GetIdValue returns. Written for this program from its callers.
using System;

namespace Csla
{
    [Serializable]
    public abstract class ReadOnlyBase<T> where T : ReadOnlyBase<T>
    {
        protected abstract object GetIdValue();

        public override bool Equals(object obj)
        {
            T other = obj as T;
            return other != null && Equals(GetIdValue(), other.GetIdValue());
        }

        public override int GetHashCode()
        {
            object id = GetIdValue();
            return id == null ? 0 : id.GetHashCode();
        }

        public override string ToString()
        {
            return Convert.ToString(GetIdValue());
        }
    }
}
