Imports System.IO
Imports System.Text

''' <summary>
''' A received X12 report, written into the stream from its ReportDescriptor. ViewReport reads it as
''' the exchange of its transaction set, shows it, and on Post (or at once when silent) hands it to
''' the PMS back end's posting (Declares.db.PostingMgr): an 835 to PostRemit, a 277 to Post277, a
''' 271 to Post271, a 999 or 997 to PostAck. A report is marked Posted unless its posting answers False.
''' </summary>
Public Class AnsiInboundStream
    Inherits MemoryStream

    Public Property ParentDescriptor() As CMLibrary.ReportDescriptor

    Public Sub ViewReport(ByVal silent As Boolean, Optional ByVal receiver As String = "")
        Dim text As String = Encoding.Default.GetString(ToArray)
        Dim report As New AnsiInboundXchg
        report.Value = text
        Dim kind As String = report.TransactionSetID
        Dim xchg As AnsiInboundXchg = report
        Select Case kind
            Case "835" : xchg = New RemitXchg
            Case "277" : xchg = New StatusResponseXchg
            Case "271" : xchg = New EligibilityResponseXchg
        End Select
        If xchg IsNot report Then xchg.Value = text
        If ParentDescriptor IsNot Nothing Then xchg.FileInfo.Add(ParentDescriptor)

        Dim posting As PMS.IPosting = CMLibrary.Declares.db.PostingMgr
        Dim canPost As Boolean = posting IsNot Nothing AndAlso CMANSI.AnsiType.GetList.ContainsKey(kind)
        If Not silent Then
            Dim lines As New StringBuilder
            For Each seg As AnsiIBSegment In xchg.Segments
                lines.AppendLine(seg.ToString & "~")
            Next
            If Not ReportViewer.ShowReport(String.Format("{0} {1}", kind, If(ParentDescriptor Is Nothing, "", ParentDescriptor.FileName)), lines.ToString, canPost) Then Return
        End If
        If Not canPost Then Return

        Dim posted As Boolean = True
        Select Case kind
            Case "835"
                posting.PostRemit(xchg)
            Case "277"
                posted = posting.Post277(xchg)
            Case "271"
                ChooseResponsesToPost(CType(xchg, EligibilityResponseXchg))
                posted = posting.Post271(xchg, receiver, "")
            Case "999", "997"
                posted = PostAcknowledgement(posting, xchg, kind)
        End Select
        If posted AndAlso ParentDescriptor IsNot Nothing Then ParentDescriptor.Posted = True
    End Sub

    ''' <summary>
    ''' Inserts, before the response of each patient asked about (a dependent, or a subscriber that
    ''' has no dependent after it), its image to post; the responses read stay as they were read.
    ''' </summary>
    Private Shared Sub ChooseResponsesToPost(ByVal xchg As EligibilityResponseXchg)
        For Each view As EligibilityResponseView In xchg.ResponseViews
            Dim read As New List(Of EligibilityResponse)(view.Responses)
            view.Responses.Clear()
            For i As Integer = 0 To read.Count - 1
                Dim dependentFollows As Boolean = i + 1 < read.Count AndAlso read(i + 1).AnsiSourceLoop = "2100D"
                If read(i).AnsiSourceLoop = "2100D" OrElse Not dependentFollows Then view.Responses.Add(read(i).ImageToPost)
                view.Responses.Add(read(i))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Hands on the transaction sets an acknowledgement answers (AK2, by control number) for the
    ''' group it names (AK1): those accepted (IK5 or AK5 A or E) and those rejected, apart. False when
    ''' a posting answers False.
    ''' </summary>
    Private Function PostAcknowledgement(ByVal posting As PMS.IPosting, ByVal xchg As AnsiInboundXchg, ByVal kind As String) As Boolean
        Dim group As Integer = 0
        Dim accepted As New List(Of String)
        Dim rejected As New List(Of String)
        Dim setNumber As String = Nothing
        For Each seg As AnsiIBSegment In xchg.Segments
            Select Case seg.SegmentType
                Case "AK1" : Integer.TryParse(seg.Element2, group)
                Case "AK2" : setNumber = seg.Element2
                Case "IK5", "AK5"
                    If setNumber IsNot Nothing Then
                        If seg.Element1 = "A" OrElse seg.Element1 = "E" Then accepted.Add(setNumber) Else rejected.Add(setNumber)
                        setNumber = Nothing
                    End If
            End Select
        Next
        Dim fileName As String = If(ParentDescriptor Is Nothing, "", ParentDescriptor.FileName)
        Dim posted As Boolean = True
        If accepted.Count > 0 Then posted = posting.PostAck(accepted, False, fileName, group, kind)
        If rejected.Count > 0 Then posted = posting.PostAck(rejected, True, fileName, group, kind) AndAlso posted
        Return posted
    End Function

End Class
