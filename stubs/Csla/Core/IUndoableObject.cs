// Stand-in for CSLA .NET's Csla.Core.IUndoableObject: the edit levels that BeginEdit, CancelEdit and
// ApplyEdit cascade through to child objects and lists. Written for this program from its callers.
namespace Csla.Core
{
    internal interface IUndoableObject
    {
        int EditLevel { get; }
        void CopyState();
        void UndoChanges();
        void AcceptChanges();
    }
}
