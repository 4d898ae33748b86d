Imports System.IO
Imports CMLibrary.Declares

''' <summary>
''' Shows an eligibility request (270) built by the guide's runner, one segment a line, and sends
''' it: AutoSend writes the interchange into the practice's Uploads folder (the outbound drop that
''' the receiver's communication picks up) and returns "" when it was sent, else the error.
''' </summary>
Public Class LYEligibilityViewer
    Inherits Form

    Private ReadOnly mXchg As ImpGuide.AnsiXchg
    Private ReadOnly mText As New TextBox

    Public Sub New(ByVal xchg As ImpGuide.AnsiXchg)
        mXchg = xchg
        Text = "Eligibility Request (270)"
        Size = New Size(800, 500)
        StartPosition = FormStartPosition.CenterScreen
        mText.Multiline = True
        mText.ReadOnly = True
        mText.ScrollBars = ScrollBars.Both
        mText.WordWrap = False
        mText.Font = New Font(FontFamily.GenericMonospace, 9)
        mText.Dock = DockStyle.Fill
        mText.Text = xchg.Text.Replace(xchg.SegmentTerminator, xchg.SegmentTerminator & vbCrLf)
        Controls.Add(mText)
    End Sub

    Public Function AutoSend() As String
        Try
            Dim folder As String = practice.CMDataPath.TrimEnd("\"c) & "\Uploads\"
            Directory.CreateDirectory(folder)
            File.WriteAllText(String.Format("{0}{1}_{2:D9}.270", folder, mXchg.TxSet.Receiver, mXchg.InterchangeNumber), mXchg.Text)
            Return ""
        Catch ex As Exception
            Return "Sending the eligibility request failed: " & ex.Message
        End Try
    End Function

End Class
