''' <summary>
''' Payer edits editor exposing a dirty flag, Save, CloseMe, CancelClose and close-button hiding.
''' </summary>
Public Interface IPayerEditsEditor
    ReadOnly Property IsDirty As Boolean
    Function CancelClose() As Boolean
    Sub CloseMe()
    Sub Save()
    Sub HideCloseButton()
End Interface
