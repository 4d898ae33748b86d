Imports CMLibrary
Imports Moq
Imports Xunit

' The integration entry point hands an eligibility request to the back end's handler, which answers
' "Request Completed" when it sent the request, else the reason it stopped; a request that throws
' is not sent.
<Collection("CM")>
Public Class IntegratorTests

    Public Sub New(ByVal env As CMEnvironment)
        env.CurrentPractice()
    End Sub

    <Fact>
    Public Sub ARequestIsSentWhenTheHandlerCompletesIt()
        Dim loaded As PMS.IPMS = Declares.myPMS
        Try
            For Each answer As KeyValuePair(Of String, Boolean) In {New KeyValuePair(Of String, Boolean)("Request Completed", True),
                                                                   New KeyValuePair(Of String, Boolean)("No Payer Eligibility Record Found for Payer ACME", False)}
                Dim handler As New Mock(Of PMS.IEVHandler)
                handler.Setup(Function(h) h.RunRequest(It.IsAny(Of Object), True)).Returns(answer.Key)
                Dim backEnd As New Mock(Of PMS.IPMS)
                backEnd.SetupGet(Function(p) p.EVHandler).Returns(handler.Object)
                Declares.myPMS = backEnd.Object
                Assert.Equal(answer.Value, RCMIntegration.Integrator.EV_SendRequest(Declares.practice.PMSID, 5501, "C100", 1, "ACME", True,
                                                                                    "W123", "1234567893", "PAYER01", "20240105"))
            Next
        Finally
            Declares.myPMS = loaded
        End Try
    End Sub

    <Fact>
    Public Sub ARequestThatThrowsIsNotSent()
        Dim loaded As PMS.IPMS = Declares.myPMS
        Try
            Dim handler As New Mock(Of PMS.IEVHandler)
            handler.Setup(Function(h) h.RunRequest(It.IsAny(Of Object), False)).Throws(New ArgumentException("Format of the initialization string does not conform to specification"))
            Dim backEnd As New Mock(Of PMS.IPMS)
            backEnd.SetupGet(Function(p) p.EVHandler).Returns(handler.Object)
            Declares.myPMS = backEnd.Object
            Assert.False(RCMIntegration.Integrator.EV_SendRequest(Declares.practice.PMSID, 13, "", 0, "test001", False,
                                                                 "123456789", "1234567893", "PAYER01", "20240105"))
        Finally
            Declares.myPMS = loaded
        End Try
    End Sub

End Class
