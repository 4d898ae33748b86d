''' <summary>
''' Payer eligibility editor exposing a dirty flag, Save, CloseMe, CancelClose and close-button
''' hiding.
''' </summary>
Public Interface IPayerEligibilityEditor
    ReadOnly Property IsDirty As Boolean
    Function CancelClose() As Boolean
    Sub CloseMe()
    Sub Save()
    Sub HideCloseButton()
End Interface
