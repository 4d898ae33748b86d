''' <summary>
''' Contract for switching practice by Guid, with events raised around login changes.
''' </summary>
Public Interface ILoginManager
    Function SwitchToPractice(ByVal practiceID As System.Guid) As Boolean
    Event LoginChanging()
    Event LoginChanged()
End Interface
