''' <summary>
''' The claim-edit settings of each payer (PayerEdits: the payers of the practice database with the
''' settings of the CM database's Insur table laid over them), one row each, saved through the list.
''' The payer's ID, name and local ID are read-only; the user's rule set is chosen by name from the
''' rule sets of CMLibrary.RuleSets.
''' </summary>
Public Class PayerEditsEditor
    Inherits EditorPart
    Implements PMS.IPayerEditsEditor

    Private mEdits As PayerEdits

    Public Sub New()
        MyBase.New("Payer Edits")
        Grid.AutoGenerateColumns = False
        Try
            Grid.Columns.AddRange(TextColumn("Code", "Payer ID", True), TextColumn("Name", "Name", True), TextColumn("LocPayerID", "Local payer ID", True),
                CheckColumn("UseMCD", "MCD"), CheckColumn("ValidateDiags", "Validate diagnoses"), CheckColumn("ValidateProcs", "Validate procedures"),
                CheckColumn("UseGlobals", "Globals"), CheckColumn("UseCCI", "CCI"), CheckColumn("UseCommon", "Common"), CheckColumn("UseCustom", "Custom"),
                RuleSetColumn("UserRule", "User rule set"))
            mEdits = PayerEdits.GetPayerEdits("")
            Source.DataSource = mEdits
            Status.Text = mEdits.Count & " payers"
        Catch ex As Exception
            Status.Text = "The payer edits could not be read: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return mEdits IsNot Nothing AndAlso mEdits.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        If mEdits Is Nothing Then Throw New InvalidOperationException("The payer edits were not read.")
        Source.EndEdit()
        mEdits = mEdits.Save()
        Source.DataSource = mEdits
    End Sub

#Region " IPayerEditsEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IPayerEditsEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IPayerEditsEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IPayerEditsEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IPayerEditsEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IPayerEditsEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
