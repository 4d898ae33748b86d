''' <summary>
''' A claim of a sent interchange and the functional group (GS06) it went in (ImpGuide.AnsiXchg.ClaimList,
''' read by 005 Posting.ClaimStatus).
''' </summary>
Public Class ClaimGroupItem
    Public Property ClaimID As String
    Public Property GroupNumber As Integer

    ''' <summary>The ID the claim was sent under (history's user_log); the ClaimID unless set.</summary>
    Public Property SentID As String
        Get
            Return If(mSentID, ClaimID)
        End Get
        Set(ByVal value As String)
            mSentID = value
        End Set
    End Property
    Private mSentID As String
End Class
