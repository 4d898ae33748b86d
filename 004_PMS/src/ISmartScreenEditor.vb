''' <summary>
''' Smart screen editor with a dirty flag, Save, CloseMe, CancelClose and close-button hiding.
''' </summary>
Public Interface ISmartScreenEditor
    Sub HideCloseButton()
    ReadOnly Property IsDirty As Boolean
    Function CancelClose() As Boolean
    Sub CloseMe()
    Sub Save()

End Interface
