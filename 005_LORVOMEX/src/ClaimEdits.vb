Imports System.Text
Imports CMLibrary

''' <summary>
''' The edits found on one claim. Errors are the High ones, Warnings the Med and Low ones
''' (Claim.EditStatus reports "Errors Exist" before "Warning"). ToString is the text
''' ClaimEditRunner writes to the claim's history Notes: one line per edit.
''' </summary>
<Serializable()> _
Public Class ClaimEdits
    Inherits List(Of ClaimEdit)

    Public ReadOnly Property Errors() As List(Of ClaimEdit)
        Get
            Return FindAll(Function(edit) edit.Severity = Declares.Severity.High)
        End Get
    End Property

    Public ReadOnly Property Warnings() As List(Of ClaimEdit)
        Get
            Return FindAll(Function(edit) edit.Severity <> Declares.Severity.High)
        End Get
    End Property

    ''' <summary>
    ''' Each line reads "Severity: Source - Message", with " (Reference)" when there is one.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim text As New StringBuilder
        For Each edit As ClaimEdit In Me
            text.Append(edit.Severity.ToString & ": " & edit.Source & " - " & edit.Message)
            If Not String.IsNullOrEmpty(edit.Reference) Then
                text.Append(" (" & edit.Reference & ")")
            End If
            text.Append(Declares.newLine)
        Next
        Return text.ToString
    End Function

End Class
