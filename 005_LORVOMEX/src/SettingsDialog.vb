''' <summary>
''' The plain frame of the set-up dialogs (AddPracticeDialog, ConfigureWizard, ConnectionWizard):
''' labelled fields, OK and Cancel, and a status line. OK runs Accept; when it throws, its message is
''' shown and the dialog stays open, otherwise the dialog closes with OK.
''' </summary>
Public MustInherit Class SettingsDialog
    Inherits Form

    Private ReadOnly mFields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True}
    Protected ReadOnly Status As New Label With {.Dock = DockStyle.Bottom, .Height = 20}

    Protected Sub New(ByVal title As String)
        Text = title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(460, 240)
        Dim ok As New Button With {.Text = "OK", .Name = "OK"}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        AddHandler ok.Click, AddressOf OKClicked
        AcceptButton = ok
        CancelButton = cancel
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.Add(cancel)
        buttons.Controls.Add(ok)
        Controls.Add(mFields)
        Controls.Add(buttons)
        Controls.Add(Status)
    End Sub

    ''' <summary>Adds a labelled text field; name is the field's control name.</summary>
    Protected Function AddField(ByVal caption As String, ByVal name As String, Optional ByVal text As String = "", Optional ByVal secret As Boolean = False) As TextBox
        Dim box As New TextBox With {.Name = name, .Text = text, .Width = 260, .UseSystemPasswordChar = secret}
        mFields.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
        mFields.Controls.Add(box)
        Return box
    End Function

    ''' <summary>Does the dialog's work; throws to keep the dialog open with the message shown.</summary>
    Protected MustOverride Sub Accept()

    Private Sub OKClicked(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Accept()
            DialogResult = DialogResult.OK
        Catch ex As Exception
            Status.Text = ex.Message
        End Try
    End Sub

End Class
