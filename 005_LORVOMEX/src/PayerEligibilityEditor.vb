''' <summary>
''' The receiver each payer's eligibility (270) requests go to (PayerEligibilityS: the practice
''' database's payers and their 'ELIG' communication, overlaid and saved in the CM database's
''' InsurancePayerCommunication), one row per payer code, saved through the list. The receiver is
''' typed.
''' </summary>
Public Class PayerEligibilityEditor
    Inherits EditorPart
    Implements PMS.IPayerEligibilityEditor

    Private mList As PayerEligibilityS

    Public Sub New()
        MyBase.New("Eligibility Receivers")
        Grid.AutoGenerateColumns = False
        Grid.Columns.AddRange(TextColumn("Code", "Payer", True), TextColumn("EligibilityReceiver", "Eligibility receiver"))
        Try
            mList = PayerEligibilityS.GetPayerEligibilitys("")
            Source.DataSource = mList
            Status.Text = mList.Count & " payers"
        Catch ex As Exception
            Status.Text = "The eligibility receivers could not be read: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return mList IsNot Nothing AndAlso mList.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        If mList Is Nothing Then Throw New InvalidOperationException("The eligibility receivers were not read.")
        Source.EndEdit()
        mList = mList.Save()
        Source.DataSource = mList
    End Sub

#Region " IPayerEligibilityEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IPayerEligibilityEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IPayerEligibilityEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IPayerEligibilityEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IPayerEligibilityEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IPayerEligibilityEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
