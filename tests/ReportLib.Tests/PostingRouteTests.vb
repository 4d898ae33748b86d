Imports CMLibrary
Imports Moq
Imports ReportLib
Imports Xunit

' A report opened silently is handed to the PMS back end's posting member of its kind and marked
' posted when that answers True; with no back end it is left as it is.
<Collection("CM")>
Public Class PostingRouteTests

    Private ReadOnly mPosting As New Mock(Of PMS.IPosting)

    Public Sub New(ByVal env As CMEnvironment)
        Declares.db.PostingMgr = mPosting.Object
        mPosting.Setup(Function(p) p.Post277(It.IsAny(Of Object))).Returns(True)
        mPosting.Setup(Function(p) p.Post271(It.IsAny(Of Object), It.IsAny(Of String), It.IsAny(Of String))).Returns(True)
        mPosting.Setup(Function(p) p.PostAck(It.IsAny(Of List(Of String)), It.IsAny(Of Boolean), It.IsAny(Of String), It.IsAny(Of Integer), It.IsAny(Of String))).Returns(True)
        mPosting.Setup(Function(p) p.PostResponse(It.IsAny(Of Object))).Returns(True)
    End Sub

    <Fact>
    Public Sub EachX12KindGoesToItsPostingMember()
        Assert.True(Samples.Open(Samples.Remit, Samples.Descriptor("835")).Posted)
        mPosting.Verify(Sub(p) p.PostRemit(It.Is(Of RemitXchg)(Function(x) x.myRemit(0).Headers(0).BPR02 = 150D AndAlso x.FileInfo(0).FileType = "835")), Times.Once)

        Assert.True(Samples.Open(Samples.Status, Samples.Descriptor("277")).Posted)
        mPosting.Verify(Sub(p) p.Post277(It.Is(Of StatusResponseXchg)(Function(x) x.ResponseViews(0).Responses(0).ClaimID = "1042")), Times.Once)

        ' Of a subscriber and the dependent asked about, the dependent's answer is the one posted:
        ' its image stands before it.
        Assert.True(Samples.Open(Samples.Eligibility, Samples.Descriptor("271"), "RCV1").Posted)
        mPosting.Verify(Sub(p) p.Post271(It.Is(Of EligibilityResponseXchg)(Function(x) _
            String.Join(" ", x.ResponseViews(0).Responses.Select(Function(r) r.AnsiSourceLoop & ":" & r.PatientName)) =
            "2100C:DOE,JOHN ImageInsertLoop:DOE,JANE 2100D:DOE,JANE"), "RCV1", ""), Times.Once)

        Assert.True(Samples.Open(Samples.Acknowledgement, Samples.Descriptor("999")).Posted)
        mPosting.Verify(Function(p) p.PostAck(It.Is(Of List(Of String))(Function(l) l.SequenceEqual({"0001"})), False, "report.999", 17, "999"), Times.Once)
        mPosting.Verify(Function(p) p.PostAck(It.Is(Of List(Of String))(Function(l) l.SequenceEqual({"0002"})), True, "report.999", 17, "999"), Times.Once)
    End Sub

    <Fact>
    Public Sub AMachineResponseGoesToPostResponse()
        Assert.True(Samples.OpenResponse(Samples.MachineResponse, Samples.Descriptor("MRR")).Posted)
        mPosting.Verify(Function(p) p.PostResponse(It.Is(Of MachineResponseXchg)(Function(x) _
            x.ResponseViews(0).FileNumber = "F0042" AndAlso
            Not x.ResponseViews(0).Payers(0).Responses(0).Rejected AndAlso
            x.ResponseViews(0).Payers(0).Responses(1).Rejected AndAlso
            CType(x, AnsiInboundXchg).FileInfo(0).FileType = "MRR")), Times.Once)
    End Sub

    <Fact>
    Public Sub WithNoBackEndOrAnUnknownKindNothingIsPosted()
        Assert.False(Samples.Open(Samples.Remit.Replace("ST*835", "ST*820"), Samples.Descriptor("820")).Posted)
        Declares.db.PostingMgr = Nothing
        Assert.False(Samples.Open(Samples.Remit, Samples.Descriptor("835")).Posted)
        mPosting.VerifyNoOtherCalls()
    End Sub

End Class
