Imports CMLibrary
Imports Xunit

' An eligibility request run by the program's eligibility screen or the integration entry point
' (EVHandler.RunRequest, quiet): a request that cannot be made is answered with the reason and
' recorded for the appointment as a reply that did not come.
<Collection("CM")>
Public Class EligibilityTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM EVTransactions", "DELETE FROM Appt", "DELETE FROM Address", "DELETE FROM PayerCommunication",
                             "INSERT INTO Appt (ApptID, ChartNumber, CaseNumber, Provider, InsuranceCarrier1) VALUES (5501, 'C100', 1, 'DR1', 'ACME')")
        Declares.db.PostingMgr = New LORVOMEX.Posting
    End Sub

    <Fact>
    Public Sub ARequestForAPayerWithNoEligibilityReceiverIsRecordedAsUnanswered()
        Dim result As String = Nothing
        CMEnvironment.Quietly(Sub() result = New LORVOMEX.EVHandler().RunRequest(New EVRequest With {.ApptID = 5501, .PayerToUse = 1}, True))
        Assert.Equal("No Payer Eligibility Record Found for Payer ACME", result)
        Assert.Equal(-1, CInt(PracticeData.Scalar("SELECT TransStatus FROM EVTransactions WHERE ApptID = 5501 AND TransStatus IS NOT NULL")))
    End Sub

    <Fact>
    Public Sub ARequestForALowerPayerTheAccountHasNotIsAnsweredWithTheReason()
        PracticeData.Execute("DELETE FROM Guarantors", "DELETE FROM guadetail")
        For Each priority As Integer In {2, 3}
            Dim result As String = Nothing
            CMEnvironment.Quietly(Sub() result = New LORVOMEX.EVHandler().RunRequest(New EVRequest With {.ApptID = 5501, .PayerToUse = priority}, True))
            Assert.Equal("No Payer Eligibility Record Found for Payer Insurance Priority # " & priority & " Not Found in this Account", result)
        Next
    End Sub

End Class
