// Stand-in for CSLA .NET's Csla.Core.ReadOnlyBindingList: a BindingList that refuses changes
// while IsReadOnly is set. Written for this program from its callers.
using System;
using System.ComponentModel;

namespace Csla.Core
{
    [Serializable]
    public abstract class ReadOnlyBindingList<C> : BindingList<C>
    {
        private bool _isReadOnly = true;

        protected ReadOnlyBindingList()
        {
            RaiseListChangedEvents = true;
            AllowNew = false;
            AllowRemove = false;
            AllowEdit = false;
        }

        public bool IsReadOnly
        {
            get { return _isReadOnly; }
            protected set
            {
                _isReadOnly = value;
                AllowNew = AllowRemove = AllowEdit = !value;
            }
        }

        private void CheckWritable()
        {
            if (_isReadOnly)
                throw new NotSupportedException("The list is read-only.");
        }

        protected override void InsertItem(int index, C item)
        {
            CheckWritable();
            base.InsertItem(index, item);
        }

        protected override void SetItem(int index, C item)
        {
            CheckWritable();
            base.SetItem(index, item);
        }

        protected override void RemoveItem(int index)
        {
            CheckWritable();
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            CheckWritable();
            base.ClearItems();
        }
    }
}
