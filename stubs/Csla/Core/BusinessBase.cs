// Stand-in for CSLA .NET's Csla.Core.BusinessBase: the state flags, validation and authorization
// rules, n-level undo and change notification of an editable business object. Written for this
// program from its callers.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.CompilerServices;
using Csla.Security;
using Csla.Validation;

namespace Csla.Core
{
    [Serializable]
    public abstract class BusinessBase : IEditableObject, INotifyPropertyChanged, IUndoableObject
    {
        private bool _isNew = true;
        private bool _isDirty = true;
        private bool _isDeleted;
        private bool _isChild;
        private object _parent;
        private ValidationRules _validationRules;
        private AuthorizationRules _authorizationRules;
        private readonly Stack<Dictionary<string, object>> _undoStates = new Stack<Dictionary<string, object>>();
        [NonSerialized] private bool _bindingEdit;

        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;

        public bool IsNew { get { return _isNew; } }
        public virtual bool IsDirty { get { return _isDirty; } }
        public bool IsDeleted { get { return _isDeleted; } }
        public virtual bool IsValid { get { return ValidationRules.BrokenRules.Count == 0; } }
        public virtual bool IsSavable { get { return IsDirty && IsValid; } }
        public BrokenRulesCollection BrokenRulesCollection { get { return ValidationRules.BrokenRules; } }

        protected bool IsChild { get { return _isChild; } }
        protected object Parent { get { return _parent; } }
        internal void SetParent(object parent) { _parent = parent; }

        /// <summary>The object's identity: equality, hashing and the default text use it.</summary>
        protected abstract object GetIdValue();

        public override bool Equals(object obj)
        {
            BusinessBase other = obj as BusinessBase;
            return other != null && other.GetType() == GetType() && Equals(GetIdValue(), other.GetIdValue());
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

        protected void MarkAsChild() { _isChild = true; }

        protected internal void MarkNew()
        {
            _isNew = true;
            _isDeleted = false;
            MarkDirty();
        }

        protected internal void MarkOld()
        {
            _isNew = false;
            _isDirty = false;
            OnPropertyChanged("");
        }

        protected void MarkDirty()
        {
            _isDirty = true;
            OnPropertyChanged("");
        }

        protected internal void MarkDeleted()
        {
            _isDeleted = true;
            MarkDirty();
        }

        /// <summary>Called by a setter after it changed its field: checks that property's rules,
        /// marks the object dirty and tells bound controls and lists.</summary>
        protected void PropertyHasChanged([CallerMemberName] string propertyName = "")
        {
            ValidationRules.CheckRules(propertyName);
            _isDirty = true;
            OnPropertyChanged(propertyName);
        }

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }

        // Validation and authorization rules

        protected internal ValidationRules ValidationRules
        {
            get
            {
                if (_validationRules == null)
                {
                    _validationRules = new ValidationRules(this);
                    AddBusinessRules();
                }
                return _validationRules;
            }
        }

        protected AuthorizationRules AuthorizationRules
        {
            get
            {
                if (_authorizationRules == null)
                {
                    _authorizationRules = new AuthorizationRules();
                    AddAuthorizationRules();
                }
                return _authorizationRules;
            }
        }

        protected virtual void AddBusinessRules() { }
        protected virtual void AddAuthorizationRules() { }

        /// <summary>True unless read rules name roles for the property and the user has none of them.</summary>
        public virtual bool CanReadProperty(string propertyName)
        {
            return AuthorizationRules.CanRead(propertyName);
        }

        /// <summary>True unless write rules name roles for the property and the user has none of them.</summary>
        public virtual bool CanWriteProperty(string propertyName)
        {
            return AuthorizationRules.CanWrite(propertyName);
        }

        // Data access, called by DataPortal; a class implements the ones it supports.

        protected virtual void DataPortal_Create() { throw NotImplemented("DataPortal_Create"); }
        protected virtual void DataPortal_Insert() { throw NotImplemented("DataPortal_Insert"); }
        protected virtual void DataPortal_Update() { throw NotImplemented("DataPortal_Update"); }
        protected virtual void DataPortal_DeleteSelf() { throw NotImplemented("DataPortal_DeleteSelf"); }

        private NotSupportedException NotImplemented(string method)
        {
            return new NotSupportedException(GetType().Name + " does not implement " + method + ".");
        }

        // n-level undo: each BeginEdit keeps a copy of the fields the subclasses declare (and of the
        // state flags); CancelEdit puts the latest copy back, ApplyEdit drops it. Child objects and
        // lists held in fields take part.

        internal int EditLevel { get { return _undoStates.Count; } }

        public void BeginEdit() { CopyState(); }

        public void CancelEdit()
        {
            UndoChanges();
            ValidationRules.CheckRules();
            OnPropertyChanged("");
        }

        public void ApplyEdit() { AcceptChanges(); }

        private IEnumerable<FieldInfo> UndoableFields()
        {
            for (Type type = GetType(); type != typeof(BusinessBase); type = type.BaseType)
                foreach (FieldInfo field in type.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                    if (!field.IsNotSerialized && !typeof(Delegate).IsAssignableFrom(field.FieldType))
                        yield return field;
        }

        private static string Key(FieldInfo field)
        {
            return field.DeclaringType.FullName + "!" + field.Name;
        }

        private void CopyState()
        {
            Dictionary<string, object> state = new Dictionary<string, object>();
            foreach (FieldInfo field in UndoableFields())
            {
                object value = field.GetValue(this);
                state[Key(field)] = value;
                IUndoableObject child = value as IUndoableObject;
                if (child != null)
                    child.CopyState();
            }
            state["!flags"] = new bool[] { _isNew, _isDirty, _isDeleted };
            _undoStates.Push(state);
        }

        private void UndoChanges()
        {
            if (_undoStates.Count == 0)
                return;
            Dictionary<string, object> state = _undoStates.Pop();
            foreach (FieldInfo field in UndoableFields())
            {
                object value;
                if (!state.TryGetValue(Key(field), out value))
                    continue;
                field.SetValue(this, value);
                IUndoableObject child = value as IUndoableObject;
                if (child != null && child.EditLevel > EditLevel)
                    child.UndoChanges();
            }
            bool[] flags = (bool[])state["!flags"];
            _isNew = flags[0];
            _isDirty = flags[1];
            _isDeleted = flags[2];
        }

        private void AcceptChanges()
        {
            if (_undoStates.Count == 0)
                return;
            _undoStates.Pop();
            foreach (FieldInfo field in UndoableFields())
            {
                IUndoableObject child = field.GetValue(this) as IUndoableObject;
                if (child != null && child.EditLevel > EditLevel)
                    child.AcceptChanges();
            }
        }

        int IUndoableObject.EditLevel { get { return EditLevel; } }
        void IUndoableObject.CopyState() { CopyState(); }
        void IUndoableObject.UndoChanges() { UndoChanges(); }
        void IUndoableObject.AcceptChanges() { AcceptChanges(); }

        // Data binding opens one edit level per row edit.

        void IEditableObject.BeginEdit()
        {
            if (_bindingEdit)
                return;
            _bindingEdit = true;
            BeginEdit();
        }

        void IEditableObject.CancelEdit()
        {
            if (!_bindingEdit)
                return;
            _bindingEdit = false;
            CancelEdit();
        }

        void IEditableObject.EndEdit()
        {
            if (!_bindingEdit)
                return;
            _bindingEdit = false;
            ApplyEdit();
        }
    }
}
