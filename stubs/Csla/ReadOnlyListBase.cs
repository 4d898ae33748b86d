// Stand-in for CSLA .NET's Csla.ReadOnlyListBase(Of T, C): a list that its DataPortal_Fetch fills and
// that refuses changes afterwards. Written for this program from its callers.
using System;

namespace Csla
{
    [Serializable]
    public abstract class ReadOnlyListBase<T, C> : Core.ReadOnlyBindingList<C> where T : ReadOnlyListBase<T, C>
    {
        protected virtual void DataPortal_Fetch(object criteria)
        {
            throw new NotSupportedException(GetType().Name + " does not implement DataPortal_Fetch.");
        }
    }
}
