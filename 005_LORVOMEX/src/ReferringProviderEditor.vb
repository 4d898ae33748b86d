''' <summary>
''' The panel of the active referring providers (ReferringProviders): one row each, changed in place
''' or added with Add, and saved together; none are deleted (CanDeleteObject).
''' </summary>
Public Class ReferringProviderEditor
    Inherits EditorPart
    Implements PMS.IReferringProviderEditor

    Private mList As ReferringProviders

    Public Sub New()
        MyBase.New("Referring Providers")
        AddRowButtons(False)
        Try
            mList = ReferringProviders.GetReferringProviders("")
            Source.DataSource = mList
            Status.Text = mList.Count & " referring providers"
        Catch ex As Exception
            Status.Text = "Not loaded: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return mList IsNot Nothing AndAlso mList.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        Source.EndEdit()
        If mList Is Nothing Then Return
        mList.Save()
        Source.ResetBindings(False)
    End Sub

#Region " IReferringProviderEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IReferringProviderEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IReferringProviderEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IReferringProviderEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IReferringProviderEditor.CloseMe
        CloseMe()
    End Sub

#End Region

End Class
