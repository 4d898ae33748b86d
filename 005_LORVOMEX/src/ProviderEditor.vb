''' <summary>
''' The panel of the practice's own providers (Providers, from pmPartners): one row each with its
''' code and name, changed in place or added with Add, and saved together. A provider
''' without a code is refused.
''' </summary>
Public Class ProviderEditor
    Inherits EditorPart
    Implements PMS.IProviderEditor

    Private mList As Providers

    Public Sub New()
        MyBase.New("Providers")
        AddRowButtons(False)
        Try
            mList = Providers.GetProviders()
            Source.DataSource = mList
            Status.Text = mList.Count & " providers"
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
        CheckRules(mList)
        mList.Save()
        Source.ResetBindings(False)
    End Sub

#Region " IProviderEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IProviderEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IProviderEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IProviderEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IProviderEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IProviderEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
