Imports System.IO
Imports System.Text

''' <summary>
''' A received machine response, written into the stream from its ReportDescriptor. ViewReport reads
''' it, shows it, and on Post (or at once when silent) hands it to the PMS back end's PostResponse;
''' the report is marked Posted unless that answers False.
''' </summary>
Public Class MachineInboundStream
    Inherits MemoryStream

    Public Property ParentDescriptor() As CMLibrary.ReportDescriptor

    Public Sub ViewReport(ByVal silent As Boolean)
        Dim text As String = Encoding.Default.GetString(ToArray)
        Dim xchg As New MachineResponseXchg
        xchg.Value = text
        If ParentDescriptor IsNot Nothing Then xchg.FileInfo.Add(ParentDescriptor)
        Dim posting As PMS.IPosting = CMLibrary.Declares.db.PostingMgr
        If Not silent Then
            If Not ReportViewer.ShowReport(If(ParentDescriptor Is Nothing, MachineResponseXchg.HeaderRecord, ParentDescriptor.FileName), text, posting IsNot Nothing) Then Return
        End If
        If posting Is Nothing Then Return
        If posting.PostResponse(xchg) AndAlso ParentDescriptor IsNot Nothing Then ParentDescriptor.Posted = True
    End Sub

End Class
