Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Reads a connection file written by VarConnExporter and shows what it holds. The guide it
''' carries is saved to the Guides folder, the receiver and the session to the practice's CM
''' database as Setup > Receivers and Communications save them; the password and licence
''' connection and screen, which have no store here, are kept in Imported. Closes with OK once a
''' file was imported.
''' </summary>
Public Class VarConnImporter
    Inherits Form
    Implements PMS.IVarConImporter

    Private ReadOnly mFile As New TextBox With {.Name = "FileName", .Width = 260}
    Private ReadOnly mContents As New TextBox With {.Name = "Contents", .Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly mStatus As New Label With {.Name = "Status", .Dock = DockStyle.Bottom, .Height = 20}
    Private mImported As VarConnection

    Public Sub New()
        Text = "Import Connection"
        ClientSize = New Size(440, 300)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Dim fileRow As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        fileRow.Controls.Add(New Label With {.Text = "File", .AutoSize = True, .Anchor = AnchorStyles.Left})
        fileRow.Controls.Add(VarConnExporter.FileRow(mFile, AddressOf Browse))
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        buttons.Controls.Add(VarConnExporter.MakeButton("Import", Sub(s, e) Import()))
        buttons.Controls.Add(VarConnExporter.MakeButton("Close", Sub(s, e) CloseClicked()))
        Controls.Add(mContents)
        Controls.Add(fileRow)
        Controls.Add(buttons)
        Controls.Add(mStatus)
    End Sub

    ''' <summary>The connection read from the file; Nothing until one was imported.</summary>
    Public ReadOnly Property Imported() As VarConnection
        Get
            Return mImported
        End Get
    End Property

    Private Function ShowAsDialog() As DialogResult Implements PMS.IVarConImporter.ShowDialog
        Return ShowDialog()
    End Function

    Private Sub Browse(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New OpenFileDialog With {.Filter = VarConnExporter.FileFilter}
            If dlg.ShowDialog(Me) = DialogResult.OK Then mFile.Text = dlg.FileName
        End Using
    End Sub

    Private Sub CloseClicked()
        DialogResult = If(mImported Is Nothing, DialogResult.Cancel, DialogResult.OK)
        Close()
    End Sub

    ''' <summary>Reads the file, saves its guide and shows its settings; a failure is shown and nothing changes.</summary>
    Private Sub Import()
        Try
            Dim conn As VarConnection
            Using fs As FileStream = File.OpenRead(mFile.Text.Trim)
                Dim bf As New BinaryFormatter With {.Binder = New ConnectionBinder}
                conn = CType(bf.Deserialize(fs), VarConnection)
            End Using
            If conn.IGuide IsNot Nothing Then conn.IGuide.Save(ImpGuide.IGuide.Folder)
            If conn.Receiver IsNot Nothing Then StoreReceiver(conn.Receiver)
            If conn.Session IsNot Nothing Then StoreSession(conn.Session)
            mImported = conn
            mContents.Text = Describe(conn)
            mStatus.Text = "Imported from " & mFile.Text.Trim
        Catch ex As Exception
            mStatus.Text = "Not imported: " & ex.Message
        End Try
    End Sub

    ''' <summary>The receiver in the Receivers list: the stored one of its code changed, or a new one.</summary>
    Private Shared Sub StoreReceiver(ByVal imported As Receiver)
        Dim list As Receivers = Receivers.GetReceivers()
        Dim stored As Receiver = list.FirstOrDefault(Function(r) String.Compare(r.Code, imported.Code, True) = 0)
        If stored Is Nothing Then
            stored = list.AddNew()
            stored.Code = imported.Code
        End If
        stored.Name = imported.Name
        stored.ClaimNumberFormat = imported.ClaimNumberFormat
        list.Save()
    End Sub

    ''' <summary>The session in the Sessions list: the stored one of its receiver and name changed, or a new one.</summary>
    Private Shared Sub StoreSession(ByVal imported As CMLibrary.Session)
        Dim list As Sessions = Sessions.GetList()
        Dim stored As CMLibrary.Session = list.FirstOrDefault(Function(s) String.Compare(s.Receiver, imported.Receiver, True) = 0 AndAlso
                                                                          String.Compare(s.Name, imported.Name, True) = 0)
        If stored Is Nothing Then
            list.Add(imported)
        Else
            stored.Address = imported.Address
            stored.UserName = imported.UserName
        End If
        list.Save()
    End Sub

    Private Shared Function Describe(ByVal conn As VarConnection) As String
        Dim lines As New List(Of String)
        If conn.Receiver IsNot Nothing Then lines.Add("Receiver: " & conn.Receiver.Code & " " & conn.Receiver.Name)
        If conn.IGuide IsNot Nothing Then lines.Add("Implementation guide: " & conn.IGuide.Name & " (saved)")
        If conn.Session IsNot Nothing Then lines.Add("Session: " & conn.Session.Name & ", " & conn.Session.Address & ", user " & conn.Session.UserName)
        If conn.Connection IsNot Nothing Then lines.Add("Licence connection: " & conn.Connection.Name)
        If conn.Screen IsNot Nothing Then lines.Add("Licence screen: " & conn.Screen.Name)
        Return String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' Lets a connection file hold only the types of a VarConnection (the receiver's CSLA state
    ''' included); any other type stops the read, as SmartScreen.Import does.
    ''' </summary>
    Private NotInheritable Class ConnectionBinder
        Inherits SerializationBinder

        Private Shared ReadOnly Allowed As New HashSet(Of String)(New Type() {
            GetType(VarConnection), GetType(RCMLicense.Connection), GetType(RCMLicense.Screen), GetType(ImpGuide.IGuide),
            GetType(ImpGuide.IGLoop), GetType(List(Of ImpGuide.IGLoop)), GetType(List(Of String)), GetType(Receiver),
            GetType(CMLibrary.Session), GetType(Guid), GetType(Date), GetType(Stack(Of Dictionary(Of String, Object))),
            GetType(Dictionary(Of String, Object))}.Select(Function(t) t.FullName))

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Nothing lets the formatter load the type named in the file.
            If Allowed.Contains(typeName) Then Return Nothing
            Throw New SerializationException("Unexpected type in connection file: " & typeName)
        End Function
    End Class

End Class
