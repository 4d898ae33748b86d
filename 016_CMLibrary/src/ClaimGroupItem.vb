''' <summary>
''' A claim of a sent interchange and the functional group (GS06) it went in (ImpGuide.AnsiXchg.ClaimList,
''' read by 005 Posting.8).
''' </summary>
Public Class ClaimGroupItem
    Public Property ClaimID As String
    Public Property GroupNumber As Integer
End Class
