// Stand-in for CSLA .NET's Csla.BusinessBase(Of T): an editable business object that saves itself
// through the data portal. Written for this program from its callers.
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace Csla
{
    [Serializable]
    public abstract class BusinessBase<T> : Core.BusinessBase where T : BusinessBase<T>
    {
        /// <summary>Inserts, updates or deletes the object according to its state; an unchanged
        /// object is returned as it is.</summary>
        public virtual T Save()
        {
            if (IsChild)
                throw new NotSupportedException("A child object is saved through its parent.");
            if (!IsValid)
                throw new InvalidOperationException("The object is not valid:" + Environment.NewLine + BrokenRulesCollection);
            if (IsDirty)
                DataPortal.Update(this);
            return (T)this;
        }

        /// <summary>A deep copy of the object, made by serializing it.</summary>
        public T Clone()
        {
            using (MemoryStream buffer = new MemoryStream())
            {
                BinaryFormatter formatter = new BinaryFormatter();
                formatter.Serialize(buffer, this);
                buffer.Position = 0;
                return (T)formatter.Deserialize(buffer);
            }
        }
    }
}
