' Contract for one claim edit: its source, message, severity and reference.
Option Explicit On

Public Interface IClaimEdit

    Property Source() As String
    Property Message() As String
    Property Severity() As Declares.Severity
    Property Reference() As String

End Interface
