''' <summary>
''' Contract holding a parent claims editor and a switch for topmost display.
''' </summary>
Public Interface IDisplayManager
    Property Parent() As PMS.IClaimsEditor

    Sub ResetTopMost(ByVal bFlag As Boolean)
End Interface
