Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports CMLibrary

''' <summary>
''' Writes a practice's connection settings (a VarConnection) to a file for VarConnImporter: a
''' receiver of the practice's CM database, an implementation guide of the Guides folder, the
''' session that reaches the receiver and its password, and a connection and a screen of this
''' licence's registration. The file is written with BinaryFormatter, as SmartScreen.Export writes
''' its files.
''' </summary>
Public Class VarConnExporter
    Inherits Form
    Implements PMS.IVarConExporter

    Friend Const FileFilter As String = "Connection files (*.vcn)|*.vcn|All files (*.*)|*.*"

    Private ReadOnly mReceiver As New TextBox With {.Name = "Receiver", .Width = 200}
    Private ReadOnly mGuide As New ComboBox With {.Name = "Guide", .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly mSessionName As New TextBox With {.Name = "SessionName", .Width = 200}
    Private ReadOnly mAddress As New TextBox With {.Name = "Address", .Width = 200}
    Private ReadOnly mUserName As New TextBox With {.Name = "UserName", .Width = 200}
    Private ReadOnly mPassword As New TextBox With {.Name = "Password", .Width = 200, .UseSystemPasswordChar = True}
    Private ReadOnly mConnection As New ComboBox With {.Name = "Connection", .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "Name"}
    Private ReadOnly mScreen As New ComboBox With {.Name = "Screen", .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "Name"}
    Private ReadOnly mFile As New TextBox With {.Name = "FileName", .Width = 200}
    Private ReadOnly mStatus As New Label With {.Name = "Status", .Dock = DockStyle.Bottom, .Height = 20}

    Public Sub New()
        Text = "Export Connection"
        ClientSize = New Size(440, 340)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Top, .ColumnCount = 2, .AutoSize = True}
        AddField(fields, "Receiver code", mReceiver)
        AddField(fields, "Implementation guide", mGuide)
        AddField(fields, "Session name", mSessionName)
        AddField(fields, "Session address", mAddress)
        AddField(fields, "Session user name", mUserName)
        AddField(fields, "Password", mPassword)
        AddField(fields, "Licence connection", mConnection)
        AddField(fields, "Licence screen", mScreen)
        AddField(fields, "File", FileRow(mFile, AddressOf Browse))
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        buttons.Controls.Add(MakeButton("Export", Sub(s, e) Export()))
        buttons.Controls.Add(MakeButton("Cancel", Sub(s, e) Close()))
        Controls.Add(fields)
        Controls.Add(buttons)
        Controls.Add(mStatus)
        Try
            mGuide.Items.AddRange(ImpGuide.IGuide.GetGuides(ImpGuide.IGuide.Folder).ToArray)
            mConnection.Items.AddRange(Declares.mylicense.Connections.ToArray)
            mScreen.Items.AddRange(Declares.mylicense.Screens.ToArray)
        Catch ex As Exception
            mStatus.Text = ex.Message
        End Try
    End Sub

    Private Function ShowAsDialog() As DialogResult Implements PMS.IVarConExporter.ShowDialog
        Return ShowDialog()
    End Function

    Private Sub Browse(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New SaveFileDialog With {.Filter = FileFilter}
            If dlg.ShowDialog(Me) = DialogResult.OK Then mFile.Text = dlg.FileName
        End Using
    End Sub

    ''' <summary>Writes the chosen settings to the file and closes with OK; a failure is shown and nothing is written.</summary>
    Private Sub Export()
        Try
            Dim conn As New VarConnection
            Dim code As String = mReceiver.Text.Trim
            If code <> "" Then
                conn.Receiver = Receiver.GetReceiver(code)
                If conn.Receiver.IsNew Then Throw New ApplicationException("There is no receiver " & code & ".")
            End If
            conn.IGuide = CType(mGuide.SelectedItem, ImpGuide.IGuide)
            conn.Session = New Session With {.Name = mSessionName.Text.Trim, .Receiver = code, .Address = mAddress.Text.Trim, .UserName = mUserName.Text.Trim}
            conn.Password = mPassword.Text
            conn.Connection = CType(mConnection.SelectedItem, RCMLicense.Connection)
            conn.Screen = CType(mScreen.SelectedItem, RCMLicense.Screen)
            Using fs As FileStream = File.Create(mFile.Text.Trim)
                Dim bf As New BinaryFormatter
                bf.Serialize(fs, conn)
            End Using
            mStatus.Text = "Exported to " & mFile.Text.Trim
            DialogResult = DialogResult.OK
        Catch ex As Exception
            mStatus.Text = "Not exported: " & ex.Message
        End Try
    End Sub

    Friend Shared Sub AddField(ByVal table As TableLayoutPanel, ByVal caption As String, ByVal box As Control)
        table.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left})
        table.Controls.Add(box)
    End Sub

    ''' <summary>A file name box with a Browse button.</summary>
    Friend Shared Function FileRow(ByVal box As TextBox, ByVal browse As EventHandler) As Control
        Dim row As New Panel With {.Size = New Size(box.Width + 90, 28)}
        Dim button As Button = MakeButton("Browse...", browse)
        box.Location = New Point(0, 3)
        button.Location = New Point(box.Width + 6, 0)
        row.Controls.Add(box)
        row.Controls.Add(button)
        Return row
    End Function

    Friend Shared Function MakeButton(ByVal caption As String, ByVal click As EventHandler) As Button
        Dim b As New Button With {.Text = caption, .AutoSize = True}
        AddHandler b.Click, click
        Return b
    End Function

End Class
