''' <summary>
''' The panel of the provider IDs (PINs) per practice address and payer: one row each with the two
''' codes, the ID and its qualifier and the address and payer names, changed in place or added with
''' Add (PIN.NewPIN, which takes PIN's add role), and saved together; a refusal, an invalid row or a
''' pair that already has a PIN is shown in the status line.
''' </summary>
Public Class PINEditor
    Inherits EditorPart
    Implements PMS.IPINEditor

    Private mList As PINs

    Public Sub New()
        MyBase.New("PINs")
        AddRowButtons(False)
        Try
            mList = PINs.GetPINs()
            Source.DataSource = mList
            Status.Text = mList.Count & " PINs"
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

#Region " IPINEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IPINEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IPINEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IPINEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IPINEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IPINEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
