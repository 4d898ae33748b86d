''' <summary>
''' Editor contract with a dirty flag, Save, CloseMe, a Boolean CancelClose check and close-button
''' hiding.
''' </summary>
Public Interface IAppointmentEditor
    Sub HideCloseButton()
    ReadOnly Property IsDirty() As Boolean
    Function CancelClose() As Boolean
    Sub CloseMe()
    Sub Save()
End Interface
