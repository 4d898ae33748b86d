''' <summary>
''' The practice options (PracticeOptions, the practice's CM database table PRACTICE_OPTIONS) as a
''' grid of one row. Only AutoCheckClaims is kept by the object; its other options read as fixed
''' values and are shown read-only.
''' </summary>
Public Class PracticeOptionsEditor
    Inherits EditorPart
    Implements PMS.IPracticeOptionsEditor

    Private mOptions As PracticeOptions

    Public Sub New()
        MyBase.New("Practice Options")
        Grid.AutoGenerateColumns = False
        Grid.Columns.Add(CheckColumn("AutoCheckClaims", "Check claims automatically"))
        Grid.Columns.Add(CheckColumn("CreateBillingNotes", "Create billing notes", True))
        Grid.Columns.Add(TextColumn("BillingNoteCode", "Billing note code", True))
        Grid.Columns.Add(CheckColumn("AutoLogOff", "Log off automatically", True))
        Grid.Columns.Add(TextColumn("LogOffMin", "Log off after (minutes)", True))
        Try
            mOptions = PracticeOptions.GetPracticeOptions()
            Source.DataSource = mOptions
        Catch ex As Exception
            Status.Text = "The practice options could not be read: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return mOptions IsNot Nothing AndAlso mOptions.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        If mOptions Is Nothing Then Throw New InvalidOperationException("The practice options were not read.")
        Source.EndEdit()
        mOptions = mOptions.Save()
        Source.DataSource = mOptions
    End Sub

#Region " IPracticeOptionsEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IPracticeOptionsEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IPracticeOptionsEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IPracticeOptionsEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IPracticeOptionsEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IPracticeOptionsEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
