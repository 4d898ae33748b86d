''' <summary>
''' Shows a received report's text, one segment or record a line, with Post (hands the report on to
''' the PMS back end's posting) and Close.
''' </summary>
Friend Class ReportViewer
    Inherits Form

    Private ReadOnly mText As New TextBox
    Private ReadOnly mPost As New Button
    Private ReadOnly mClose As New Button

    Private Sub New(ByVal title As String, ByVal text As String, ByVal canPost As Boolean)
        Me.Text = title
        Size = New Size(800, 600)
        StartPosition = FormStartPosition.CenterScreen
        mText.Multiline = True
        mText.ReadOnly = True
        mText.ScrollBars = ScrollBars.Both
        mText.WordWrap = False
        mText.Font = New Font(FontFamily.GenericMonospace, 9)
        mText.Dock = DockStyle.Fill
        mText.Text = text
        Dim buttons As New FlowLayoutPanel
        buttons.Dock = DockStyle.Bottom
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.AutoSize = True
        mClose.Text = "Close"
        mClose.DialogResult = DialogResult.Cancel
        mPost.Text = "Post"
        mPost.DialogResult = DialogResult.OK
        mPost.Enabled = canPost
        buttons.Controls.Add(mClose)
        buttons.Controls.Add(mPost)
        Controls.Add(mText)
        Controls.Add(buttons)
        CancelButton = mClose
        ActiveControl = mClose
    End Sub

    ''' <summary>Shows the report; True when Post was chosen.</summary>
    Public Shared Function ShowReport(ByVal title As String, ByVal text As String, ByVal canPost As Boolean) As Boolean
        Using viewer As New ReportViewer(title, text, canPost)
            Return viewer.ShowDialog() = DialogResult.OK
        End Using
    End Function

End Class
