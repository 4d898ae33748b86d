Imports CMLibrary
Imports ReportLib
Imports Xunit

' Received reports read by ReportLib and handed to LORVOMEX's posting, as the program's report
' browser does once the back end is loaded; the tests read back the rows the posting writes.
<Collection("CM")>
Public Class PostingTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
        PracticeData.Execute("DELETE FROM EVTransactions", "DELETE FROM appointments", "DELETE FROM INSCO",
                             "INSERT INTO appointments (ApptID, PatientID) VALUES (5501, 'C100')",
                             "INSERT INTO INSCO (INSCONAME, INSCODATAPAYERID) VALUES ('ACME INSURANCE', 'W123')")
        Declares.db.PostingMgr = New LORVOMEX.Posting
        Declares.db.PracticeChooser = New LORVOMEX.PracticeChooser
    End Sub

    <Fact>
    Public Sub AnEligibilityReplyIsPostedForTheAppointmentAskedAbout()
        Declares.practice.ActiveRequest = New EVRequest With {.ApptID = 5501, .PatientID = "C100"}
        Dim rd As ReportDescriptor = Nothing
        CMEnvironment.Quietly(Sub() rd = Samples.Open(Samples.Eligibility, Samples.Descriptor("271"), "RCV1"))
        Assert.True(rd.Posted)
        Assert.Equal(1, CInt(PracticeData.Scalar("SELECT COUNT(*) FROM EVTransactions")))
        Assert.Equal("C100", PracticeData.Scalar("SELECT PatientID FROM EVTransactions WHERE ApptID = 5501"))
    End Sub

    <Fact>
    Public Sub ARequestWithNoReplyIsPostedWithWhatTheSendingSaid()
        Declares.practice.ActiveRequest = New EVRequest With {.ApptID = 5501, .PatientID = "C100"}
        CMEnvironment.Quietly(Sub() Assert.True(Declares.db.PostingMgr.Post271_NoResponse(New EligibilityResponse, "No connection to the receiver")))
        Assert.Equal(1, CInt(PracticeData.Scalar("SELECT COUNT(*) FROM EVTransactions")))
    End Sub

End Class
