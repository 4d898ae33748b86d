// Stand-in for CSLA .NET's Csla.BusinessListBase(Of T, C): an editable list of child objects that
// keeps the children removed from it until it is saved. Written for this program from its callers.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace Csla
{
    [Serializable]
    public abstract class BusinessListBase<T, C> : BindingList<C>, Core.IUndoableObject
        where T : BusinessListBase<T, C>
        where C : Core.BusinessBase
    {
        private readonly List<C> _deletedList = new List<C>();
        private readonly Stack<List<C>[]> _undoStates = new Stack<List<C>[]>();
        private bool _restoring;

        /// <summary>Children removed from the list that exist in the database; DataPortal_Update deletes them.</summary>
        protected List<C> DeletedList { get { return _deletedList; } }

        public bool IsDirty { get { return _deletedList.Count > 0 || this.Any(child => child.IsDirty); } }
        public bool IsValid { get { return this.All(child => child.IsValid); } }
        public bool IsSavable { get { return IsDirty && IsValid; } }

        /// <summary>Saves the changed, new and removed children through DataPortal_Update.</summary>
        public virtual T Save()
        {
            if (!IsValid)
                throw new InvalidOperationException("A child object is not valid.");
            if (IsDirty)
                DataPortal.Update(this);
            return (T)this;
        }

        protected virtual void DataPortal_Update()
        {
            throw new NotSupportedException(GetType().Name + " does not implement DataPortal_Update.");
        }

        protected override void InsertItem(int index, C item)
        {
            item.SetParent(this);
            base.InsertItem(index, item);
        }

        protected override void SetItem(int index, C item)
        {
            Removed(this[index]);
            item.SetParent(this);
            base.SetItem(index, item);
        }

        protected override void RemoveItem(int index)
        {
            C child = this[index];
            base.RemoveItem(index);
            Removed(child);
        }

        protected override void ClearItems()
        {
            List<C> children = new List<C>(this);
            base.ClearItems();
            foreach (C child in children)
                Removed(child);
        }

        private void Removed(C child)
        {
            if (_restoring)
                return;
            child.MarkDeleted();
            if (!child.IsNew)
                _deletedList.Add(child);
        }

        // n-level undo over the list's membership and its children.

        private int EditLevel { get { return _undoStates.Count; } }

        private IEnumerable<Core.IUndoableObject> Children()
        {
            return this.Concat(_deletedList).Cast<Core.IUndoableObject>();
        }

        public void BeginEdit()
        {
            _undoStates.Push(new[] { new List<C>(this), new List<C>(_deletedList) });
            foreach (Core.IUndoableObject child in Children())
                child.CopyState();
        }

        public void CancelEdit()
        {
            if (_undoStates.Count == 0)
                return;
            List<C>[] state = _undoStates.Pop();
            bool raise = RaiseListChangedEvents;
            RaiseListChangedEvents = false;
            _restoring = true;
            try
            {
                Clear();
                foreach (C child in state[0])
                    Add(child);
            }
            finally
            {
                _restoring = false;
            }
            _deletedList.Clear();
            _deletedList.AddRange(state[1]);
            foreach (Core.IUndoableObject child in Children())
                if (child.EditLevel > EditLevel)
                    child.UndoChanges();
            RaiseListChangedEvents = raise;
            ResetBindings();
        }

        public void ApplyEdit()
        {
            if (_undoStates.Count == 0)
                return;
            _undoStates.Pop();
            foreach (Core.IUndoableObject child in Children())
                if (child.EditLevel > EditLevel)
                    child.AcceptChanges();
        }

        int Core.IUndoableObject.EditLevel { get { return EditLevel; } }
        void Core.IUndoableObject.CopyState() { BeginEdit(); }
        void Core.IUndoableObject.UndoChanges() { CancelEdit(); }
        void Core.IUndoableObject.AcceptChanges() { ApplyEdit(); }
    }
}
