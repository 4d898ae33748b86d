''' <summary>
''' A claim status response (X12 277) read for posting. The information source (HL 20) names the
''' payer and the information receiver (HL 21) the submitter. Each claim's trace number (TRN02)
''' starts a StatusResponse, which takes the claim's status (the first STC after it); a service line
''' (SVC) that follows adds a StatusResponseService with its own STC. One ResponseView holds the
''' claims of each transaction set.
''' </summary>
Public Class StatusResponseXchg
    Inherits AnsiInboundXchg

    Private ReadOnly mViews As New List(Of StatusResponseView)

    Public ReadOnly Property ResponseViews() As List(Of StatusResponseView)
        Get
            Return mViews
        End Get
    End Property

    Protected Overrides Sub Read(ByVal text As String)
        MyBase.Read(text)
        mViews.Clear()
        Dim view As StatusResponseView = Nothing
        Dim level As String = ""
        Dim response As StatusResponse = Nothing
        Dim service As StatusResponseService = Nothing
        Dim statusTaken As Boolean = False
        For Each seg As AnsiIBSegment In Segments
            Select Case seg.SegmentType
                Case "ST"
                    view = New StatusResponseView
                    mViews.Add(view)
                    response = Nothing
                    service = Nothing
                Case "HL"
                    level = seg.Element(3)
                    response = Nothing
                    service = Nothing
                Case "NM1"
                    If level = "20" Then
                        PayerName = seg.Element(3)
                        PayerID = seg.Element(9)
                    ElseIf level = "21" Then
                        SubmitterName = seg.Element(3)
                        SubmitterID = seg.Element(9)
                    End If
                Case "TRN"
                    If level = "22" OrElse level = "23" OrElse level = "PT" Then
                        response = New StatusResponse
                        response.ClaimID = seg.Element2
                        view.Responses.Add(response)
                        service = Nothing
                        statusTaken = False
                    End If
                Case "SVC"
                    If response IsNot Nothing Then
                        service = New StatusResponseService
                        response.Services.Add(service)
                        statusTaken = False
                    End If
                Case "STC"
                    If Not statusTaken Then
                        If service IsNot Nothing Then
                            ReadStatus(service, seg)
                            statusTaken = True
                        ElseIf response IsNot Nothing Then
                            ReadStatus(response, seg)
                            statusTaken = True
                        End If
                    End If
            End Select
        Next
    End Sub

    ''' <summary>The three composites of an STC: the status (STC01) and the further statuses STC10 and STC11.</summary>
    Private Sub ReadStatus(ByVal status As StatusResponseService, ByVal seg As AnsiIBSegment)
        status.STC01_1 = Component(seg.Element(1), 1)
        status.STC01_2 = Component(seg.Element(1), 2)
        status.STC01_3 = Component(seg.Element(1), 3)
        status.STC10_1 = Component(seg.Element(10), 1)
        status.STC10_2 = Component(seg.Element(10), 2)
        status.STC10_3 = Component(seg.Element(10), 3)
        status.STC11_1 = Component(seg.Element(11), 1)
        status.STC11_2 = Component(seg.Element(11), 2)
        status.STC11_3 = Component(seg.Element(11), 3)
        status.STC01_1Def = EDITypes.Describe(EDITypes.ClaimStatusCategories, status.STC01_1)
        status.STC10_1Def = EDITypes.Describe(EDITypes.ClaimStatusCategories, status.STC10_1)
        status.STC11_1Def = EDITypes.Describe(EDITypes.ClaimStatusCategories, status.STC11_1)
    End Sub

End Class

''' <summary>The claims of one transaction set of a 277.</summary>
Public Class StatusResponseView

    Private ReadOnly mResponses As New List(Of StatusResponse)

    Public ReadOnly Property Responses() As List(Of StatusResponse)
        Get
            Return mResponses
        End Get
    End Property

End Class

''' <summary>
''' The status of a service line: the category, status and entity codes of STC01, STC10 and STC11
''' (STCnn_1 to STCnn_3), each category described (STCnn_1Def).
''' </summary>
Public Class StatusResponseService
    Public Property STC01_1() As String = ""
    Public Property STC01_1Def() As String = ""
    Public Property STC01_2() As String = ""
    Public Property STC01_2Def() As String = ""
    Public Property STC01_3() As String = ""
    Public Property STC01_3Def() As String = ""
    Public Property STC10_1() As String = ""
    Public Property STC10_1Def() As String = ""
    Public Property STC10_2() As String = ""
    Public Property STC10_2Def() As String = ""
    Public Property STC10_3() As String = ""
    Public Property STC10_3Def() As String = ""
    Public Property STC11_1() As String = ""
    Public Property STC11_1Def() As String = ""
    Public Property STC11_2() As String = ""
    Public Property STC11_2Def() As String = ""
    Public Property STC11_3() As String = ""
    Public Property STC11_3Def() As String = ""
End Class

''' <summary>The status of one claim (by its trace number) and of its service lines.</summary>
Public Class StatusResponse
    Inherits StatusResponseService

    Private ReadOnly mServices As New List(Of StatusResponseService)

    Public Property ClaimID() As String = ""

    Public ReadOnly Property Services() As List(Of StatusResponseService)
        Get
            Return mServices
        End Get
    End Property

End Class
