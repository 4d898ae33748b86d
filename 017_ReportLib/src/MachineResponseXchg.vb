''' <summary>
''' A clearinghouse's machine-readable response to a claim file, read for posting. The report is
''' text, one record a line, its fields separated by "|":
''' <code>
''' MRR|file number           the claim file the response is about (first line)
''' PAYER|payer ID|payer name the payer of the claims that follow
''' CLAIM|claim ID|A or R     a claim accepted (A) or rejected (R)
''' </code>
''' </summary>
Public Class MachineResponseXchg
    Inherits AnsiInboundXchg

    ''' <summary>The record that starts a machine response.</summary>
    Public Const HeaderRecord As String = "MRR"

    Private ReadOnly mViews As New List(Of MachineResponseView)

    Public ReadOnly Property ResponseViews() As List(Of MachineResponseView)
        Get
            Return mViews
        End Get
    End Property

    Protected Overrides Sub Read(ByVal text As String)
        mViews.Clear()
        Dim view As MachineResponseView = Nothing
        Dim payer As ClaimResponsePayer = Nothing
        For Each line As String In text.Replace(vbCr, "").Split(ChrW(10))
            Dim fields() As String = line.Trim.Split("|"c)
            Select Case fields(0)
                Case HeaderRecord
                    view = New MachineResponseView
                    view.FileNumber = Field(fields, 1)
                    mViews.Add(view)
                Case "PAYER"
                    If view IsNot Nothing Then
                        payer = New ClaimResponsePayer
                        PayerID = Field(fields, 1)
                        PayerName = Field(fields, 2)
                        view.Payers.Add(payer)
                    End If
                Case "CLAIM"
                    If payer IsNot Nothing Then
                        Dim response As New ClaimResponse
                        response.ClaimID = Field(fields, 1)
                        response.Rejected = Field(fields, 2).ToUpper = "R"
                        payer.Responses.Add(response)
                    End If
            End Select
        Next
    End Sub

    Private Shared Function Field(ByVal fields() As String, ByVal index As Integer) As String
        If index < fields.Length Then Return fields(index).Trim
        Return ""
    End Function

End Class

''' <summary>The response to one claim file: its number and the claims by payer.</summary>
Public Class MachineResponseView

    Private ReadOnly mPayers As New List(Of ClaimResponsePayer)

    Public Property FileNumber() As String = ""

    Public ReadOnly Property Payers() As List(Of ClaimResponsePayer)
        Get
            Return mPayers
        End Get
    End Property

End Class

''' <summary>The claims of one payer in a machine response.</summary>
Public Class ClaimResponsePayer

    Private ReadOnly mResponses As New List(Of ClaimResponse)

    Public ReadOnly Property Responses() As List(Of ClaimResponse)
        Get
            Return mResponses
        End Get
    End Property

End Class

''' <summary>One claim of a machine response, accepted or rejected.</summary>
Public Class ClaimResponse
    Public Property ClaimID() As String = ""
    Public Property Rejected() As Boolean
End Class
