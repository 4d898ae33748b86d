Imports ReportLib
Imports Xunit

' The received X12 reports read into the exchanges the posting takes.
Public Class ReaderTests

    <Fact>
    Public Sub ARemittanceIsReadIntoItsCheckClaimLinesAndAdjustments()
        Dim xchg As New RemitXchg
        xchg.Value = Samples.Remit
        Dim remit As Remit = xchg.myRemit(0)
        Dim header As RemitHeader = remit.Headers(0)
        Assert.Equal(150D, header.BPR02)
        Assert.Equal(New Date(2020, 1, 5), header.CheckDate)
        Assert.Equal("CHK123", header.TRN02)
        Assert.Equal("ACME INSURANCE", header.PayerName02)
        Assert.Equal("1234567893", header.PayeeName04)

        Dim claim As RemitClaim = header.Claims(0)
        Assert.True(claim.TokenIsValid)
        Assert.Equal("1042", claim.Token_ClaimNumber)
        Assert.Equal("BCBS", claim.Token_InsuranceCode)
        Assert.Equal(160D, claim.CLPPaidAmount)
        Assert.Equal(160D, claim.TotalPayments)
        Assert.Equal("DOE", claim.PatientName03)
        Assert.Equal("W123", claim.InsuredID)
        Assert.Equal("11", claim.PlaceOfService)
        Assert.Equal(2, remit.Services.Count)

        Dim office As RemitService = claim.Services(0)
        Assert.Equal("99213", office.ServiceCode)
        Assert.Equal("25", office.M1)
        Assert.Equal(100D, office.PaidAmount)
        Assert.Equal(New Date(2019, 12, 16), office.DateFrom)
        Assert.Equal(777, office.REF6R)
        Assert.Equal("N130", office.Remarks(0).Element2)
        Assert.Same(claim, office.Claim)
        ' The second line has no date of its own: it takes the claim's statement date.
        Assert.Equal(New Date(2019, 12, 15), claim.Services(1).DateFrom)

        Dim cas As AnsiIBSegment = claim.Services(1).ServiceAdjustments(0)
        Assert.Equal("PR", cas.Element1)
        Assert.Equal("2", cas.Element(5))
        Assert.Equal("5.00", cas.Element(6))
        Assert.Equal("", cas.Element(9))

        Assert.Equal("PER:C100", remit.PLBs(0).Element(3))
        Assert.Matches("PER[" & xchg.SubRegex, remit.PLBs(0).Element(3))
        Assert.True(remit.CheckAndBalance())
        remit.PLBs.Clear()
        Assert.False(remit.CheckAndBalance())
    End Sub

    <Fact>
    Public Sub AClaimStatusResponseGivesEachClaimAndLineItsStatus()
        Dim xchg As New StatusResponseXchg
        xchg.Value = Samples.Status
        Assert.Equal("ACME INSURANCE", xchg.PayerName)
        Assert.Equal("12345", xchg.PayerID)
        Assert.Equal("S123", xchg.SubmitterID)
        Dim claim As StatusResponse = xchg.ResponseViews(0).Responses(0)
        Assert.Equal("1042", claim.ClaimID)
        Assert.Equal("A1", claim.STC01_1)
        Assert.Equal("Acknowledgement/Receipt", claim.STC01_1Def)
        Assert.Equal("20", claim.STC01_2)
        Assert.Equal("PR", claim.STC01_3)
        Assert.Equal("F2", claim.Services(0).STC01_1)
        Assert.Equal("88", claim.Services(0).STC01_2)
    End Sub

    <Fact>
    Public Sub AnEligibilityResponseGivesTheSubscriberDependentAndValidations()
        Dim xchg As New EligibilityResponseXchg
        xchg.Value = Samples.Eligibility
        Assert.Equal("12345", xchg.PayerID)
        Assert.Equal("MAIN STREET CLINIC", xchg.SubmitterName)
        Dim view As EligibilityResponseView = xchg.ResponseViews(0)
        Dim subscriber As EligibilityResponse = view.Responses(0)
        Assert.Equal("2100C", subscriber.AnsiSourceLoop)
        Assert.Equal("DOE,JOHN", subscriber.PatientName)
        Assert.Equal("W123", subscriber.InsuredID)
        Assert.Equal("5501", subscriber.RequestID)
        Assert.Equal("C100", subscriber.PatientID)
        Assert.Equal("Success", subscriber.Validation)
        Assert.Equal("30", subscriber.Services(0).EBServiceType)
        Assert.Equal("Active Coverage", subscriber.Services(0).EBStatusDesc)
        Assert.Equal("PLAN ACTIVE", subscriber.Services(0).MSGs(0).Message)

        Dim dependent As EligibilityResponse = view.Responses(1)
        Assert.Equal("2100D", dependent.AnsiSourceLoop)
        Assert.Equal("DOE,JANE", dependent.PatientName)
        Assert.Equal("Failed: Patient Not Found", dependent.Validation)
        Assert.Equal("Please Correct and Resubmit", view.AAAs(0).FollowupActionDesc)
    End Sub

    <Fact>
    Public Sub TextThatIsNoInterchangeReadsAsNoSegments()
        Dim xchg As New RemitXchg
        xchg.Value = "not an X12 file"
        Assert.Empty(xchg.Segments)
        Assert.Empty(xchg.myRemit)
        Assert.Equal("not an X12 file", xchg.RawText)
    End Sub

End Class
