''' <summary>
''' Lets callers check an options editor's unsaved state and drive its saving and closing.
''' </summary>
Public Interface IPracticeOptionsEditor
    ReadOnly Property IsDirty As Boolean
    Function CancelClose() As Boolean
    Sub CloseMe()
    Sub Save()

    Sub HideCloseButton()
End Interface
