''' <summary>
''' An eligibility response (X12 271) read for posting. The information source (HL 20) names the
''' payer and the information receiver (HL 21) the submitter. Each subscriber (HL 22, loop 2100C)
''' and dependent (HL 23, loop 2100D) is an EligibilityResponse: its name and IDs, the request's
''' trace number (TRN*2), its benefits (EB, with the MSG texts after each) and its validation. The
''' request validations (AAA) of a transaction set are kept on its ResponseView.
''' </summary>
Public Class EligibilityResponseXchg
    Inherits AnsiInboundXchg

    ''' <summary>The source loop of the image of a response that a viewer's Post hands on to the PMS.</summary>
    Public Const ImageInsertLoop As String = "ImageInsertLoop"

    Private ReadOnly mViews As New List(Of EligibilityResponseView)

    Public ReadOnly Property ResponseViews() As List(Of EligibilityResponseView)
        Get
            Return mViews
        End Get
    End Property

    Protected Overrides Sub Read(ByVal text As String)
        MyBase.Read(text)
        mViews.Clear()
        Dim view As EligibilityResponseView = Nothing
        Dim level As String = ""
        Dim response As EligibilityResponse = Nothing
        Dim benefit As EligibilityResponseService = Nothing
        For Each seg As AnsiIBSegment In Segments
            Select Case seg.SegmentType
                Case "ST"
                    view = New EligibilityResponseView
                    mViews.Add(view)
                    response = Nothing
                Case "HL"
                    level = seg.Element(3)
                    response = Nothing
                    benefit = Nothing
                    If level = "22" OrElse level = "23" Then
                        response = New EligibilityResponse
                        response.AnsiSourceLoop = If(level = "22", "2100C", "2100D")
                        response.InsuranceID = PayerID
                        view.Responses.Add(response)
                    End If
                Case "NM1"
                    If level = "20" Then
                        PayerName = seg.Element(3)
                        PayerID = seg.Element(9)
                    ElseIf level = "21" Then
                        SubmitterName = (seg.Element(3) & " " & seg.Element(4)).Trim
                        SubmitterID = seg.Element(9)
                    ElseIf response IsNot Nothing AndAlso benefit Is Nothing Then
                        response.PatientName = seg.Element(3) & If(seg.Element(4) = "", "", "," & seg.Element(4))
                        If seg.Element1 = "IL" Then response.InsuredID = seg.Element(9)
                    End If
                Case "TRN"
                    If response IsNot Nothing AndAlso seg.Element1 = "2" Then response.RequestID = seg.Element2
                Case "REF"
                    If response IsNot Nothing Then
                        If seg.Element1 = "EJ" Then response.PatientID = seg.Element2
                        If seg.Element1 = "18" Then response.InsurancePlanCode = seg.Element2
                    End If
                Case "EB"
                    If response IsNot Nothing Then
                        benefit = New EligibilityResponseService
                        benefit.EBStatusCode = seg.Element1
                        benefit.EBStatusDesc = EDITypes.Describe(EDITypes.EligibilityCodes, seg.Element1)
                        benefit.EBServiceType = seg.Element(3)
                        response.Services.Add(benefit)
                    End If
                Case "MSG"
                    If benefit IsNot Nothing Then
                        Dim message As New EligibilityResponseMessage
                        message.Message = seg.Element1
                        benefit.MSGs.Add(message)
                    End If
                Case "AAA"
                    Dim validation As New RequestValidation
                    validation.RejectReasonDesc = EDITypes.Describe(EDITypes.RejectReasons, seg.Element(3))
                    validation.FollowupActionDesc = EDITypes.Describe(EDITypes.FollowupActions, seg.Element(4))
                    view.AAAs.Add(validation)
                    If response IsNot Nothing AndAlso seg.Element1 = "N" Then
                        response.Validation = "Failed: " & validation.RejectReasonDesc
                    End If
            End Select
        Next
    End Sub

End Class

''' <summary>The responses and request validations of one transaction set of a 271.</summary>
Public Class EligibilityResponseView

    Private ReadOnly mResponses As New List(Of EligibilityResponse)
    Private ReadOnly mAAAs As New List(Of RequestValidation)

    Public ReadOnly Property Responses() As List(Of EligibilityResponse)
        Get
            Return mResponses
        End Get
    End Property

    Public ReadOnly Property AAAs() As List(Of RequestValidation)
        Get
            Return mAAAs
        End Get
    End Property

End Class

''' <summary>
''' The answer for one subscriber or dependent. Validation is "Success" unless a request
''' validation refused the request ("Failed: " and the reason).
''' </summary>
Public Class EligibilityResponse

    Private ReadOnly mServices As New EligibilityResponseServices

    Public ReadOnly Property Services() As EligibilityResponseServices
        Get
            Return mServices
        End Get
    End Property

    ''' <summary>The loop the response was read from, 2100C or 2100D; ImageInsertLoop for its image to post.</summary>
    Public Property AnsiSourceLoop() As String = ""
    ''' <summary>The patient's account number (REF*EJ).</summary>
    Public Property PatientID() As String = ""
    ''' <summary>"LAST,FIRST".</summary>
    Public Property PatientName() As String = ""
    ''' <summary>The request's trace number (TRN*2).</summary>
    Public Property RequestID() As String = ""
    ''' <summary>The ID of the payer that answered (NM1*PR of 2100A).</summary>
    Public Property InsuranceID() As String = ""
    ''' <summary>The plan number (REF*18).</summary>
    Public Property InsurancePlanCode() As String = ""
    Public Property InsuredID() As String = ""
    Public Property Validation() As String = "Success"

    ''' <summary>A copy of the response, with its benefits, in loop ImageInsertLoop.</summary>
    Public Function ImageToPost() As EligibilityResponse
        Dim image As EligibilityResponse = CType(MemberwiseClone(), EligibilityResponse)
        image.AnsiSourceLoop = EligibilityResponseXchg.ImageInsertLoop
        Return image
    End Function

End Class

''' <summary>The benefits of a response.</summary>
Public Class EligibilityResponseServices
    Inherits List(Of EligibilityResponseService)
End Class

''' <summary>One benefit (EB): its eligibility code and description, service type and messages.</summary>
Public Class EligibilityResponseService

    Private ReadOnly mMSGs As New List(Of EligibilityResponseMessage)

    Public ReadOnly Property MSGs() As List(Of EligibilityResponseMessage)
        Get
            Return mMSGs
        End Get
    End Property

    Public Property EBStatusCode() As String = ""
    Public Property EBStatusDesc() As String = ""
    Public Property EBServiceType() As String = ""

End Class

''' <summary>A free-form message of a benefit (MSG01).</summary>
Public Class EligibilityResponseMessage
    Public Property Message() As String = ""
End Class

''' <summary>A request validation (AAA): why the request was refused and what to do.</summary>
Public Class RequestValidation
    Public Property RejectReasonDesc() As String = ""
    Public Property FollowupActionDesc() As String = ""
End Class
