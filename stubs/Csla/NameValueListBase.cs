// Stand-in for CSLA .NET's Csla.NameValueListBase: a read-only list of key/value pairs that a
// business object fills in its DataPortal_Fetch. Written for this program from its callers.
using System;

namespace Csla
{
    [Serializable]
    public abstract class NameValueListBase<K, V> : Core.ReadOnlyBindingList<NameValueListBase<K, V>.NameValuePair>
    {
        protected virtual void DataPortal_Fetch(object criteria)
        {
            throw new NotSupportedException(GetType().Name + " does not implement DataPortal_Fetch.");
        }

        [Serializable]
        public class NameValuePair
        {
            private readonly K _key;
            private readonly V _value;

            public NameValuePair(K key, V value)
            {
                _key = key;
                _value = value;
            }

            public K Key { get { return _key; } }
            public V Value { get { return _value; } }

            public override string ToString()
            {
                return Convert.ToString(_value);
            }
        }

        /// <summary>The criteria a list is fetched with: the type of the list to fetch.</summary>
        [Serializable]
        public class Criteria
        {
            private readonly Type _objectType;

            public Criteria(Type collectionType)
            {
                _objectType = collectionType;
            }

            public Type ObjectType { get { return _objectType; } }
        }
    }
}
