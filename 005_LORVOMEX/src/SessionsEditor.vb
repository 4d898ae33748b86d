''' <summary>
''' The communication sessions panel (ISessionsEditor): the sessions of the practice's CM database
''' (Sessions), one row each with its name, receiver (one of the receivers' codes), address and user
''' name; rows can be added and removed.
''' </summary>
Public Class SessionsEditor
    Inherits EditorPart
    Implements PMS.ISessionsEditor

    Private mSessions As Sessions

    Public Sub New()
        MyBase.New("Communication Sessions")
        Grid.AutoGenerateColumns = False
        AddRowButtons(True)
        Grid.Columns.Add(TextColumn("Name", "Name"))
        Dim receiver As New DataGridViewComboBoxColumn With {.Name = "Receiver", .DataPropertyName = "Receiver", .HeaderText = "Receiver"}
        Grid.Columns.Add(receiver)
        Grid.Columns.Add(TextColumn("Address", "Address"))
        Grid.Columns.Add(TextColumn("UserName", "User name"))
        Try
            mSessions = Sessions.GetList()
            ' A stored receiver that is no longer in the receivers stays choosable, so its row still shows.
            Dim codes As IEnumerable(Of String) = Receivers.GetReceivers().Select(Function(r) r.Code)
            receiver.Items.AddRange({""}.Union(codes).Union(mSessions.Select(Function(s) s.Receiver)).ToArray)
            Source.DataSource = mSessions
            Status.Text = mSessions.Count & " sessions"
        Catch ex As Exception
            Status.Text = "The sessions could not be read: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return mSessions IsNot Nothing AndAlso mSessions.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        If mSessions IsNot Nothing Then mSessions.Save()
    End Sub

#Region " ISessionsEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.ISessionsEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.ISessionsEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.ISessionsEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.ISessionsEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.ISessionsEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
