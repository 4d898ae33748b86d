''' <summary>
''' Referring provider editor with a dirty flag, Save, CloseMe and CancelClose, but no close-button
''' hiding.
''' </summary>
Public Interface IReferringProviderEditor
    ReadOnly Property IsDirty As Boolean
    Function CancelClose() As Boolean
    Sub CloseMe()
    Sub Save()
End Interface
