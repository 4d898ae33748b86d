''' <summary>
''' The insurance payers of the practice database (Payers: Insurance, InsuranceAddress and the edit
''' settings of InsurancePayerCommunication), one row each, saved through the list. The code is the
''' payer's key and stays read-only; payers are neither added nor removed here (Payer has no factory
''' for a new payer, Payers.CanDeleteObject is False).
''' </summary>
Public Class PayerEditor
    Inherits EditorPart
    Implements PMS.IPayerEditor

    Private mPayers As Payers

    Public Sub New()
        MyBase.New("Payers")
        Grid.AutoGenerateColumns = False
        Try
            Grid.Columns.AddRange(TextColumn("Code", "Code", True), TextColumn("Name", "Name"), TextColumn("AddressName", "Address name"),
                TextColumn("AddressLine1", "Address line 1"), TextColumn("AddressLine2", "Address line 2"), TextColumn("City", "City"),
                TextColumn("State", "State"), TextColumn("Zip", "Zip"), TextColumn("Phone", "Phone"), RuleSetColumn("UsersRule", "Users rule"),
                CheckColumn("UseMCD", "MCD"), CheckColumn("UseCCI", "CCI"), CheckColumn("UseCommon", "Common"), CheckColumn("UseCustom", "Custom"),
                CheckColumn("ValidateProcs", "Validate procedures"), CheckColumn("ValidateDiags", "Validate diagnoses"), CheckColumn("UseGlobals", "Globals"))
            mPayers = Payers.GetPayers("")
            Source.DataSource = mPayers
            Status.Text = mPayers.Count & " payers"
        Catch ex As Exception
            Status.Text = "The payers could not be read: " & ex.Message
        End Try
    End Sub

    Protected Overrides Function HasChanges() As Boolean
        Return mPayers IsNot Nothing AndAlso mPayers.IsDirty
    End Function

    Protected Overrides Sub SaveChanges()
        If mPayers Is Nothing Then Throw New InvalidOperationException("The payers were not read.")
        Source.EndEdit()
        mPayers = mPayers.Save()
        Source.DataSource = mPayers
    End Sub

#Region " IPayerEditor "

    Private ReadOnly Property Changed() As Boolean Implements PMS.IPayerEditor.IsDirty
        Get
            Return IsDirty
        End Get
    End Property

    Private Sub SaveAll() Implements PMS.IPayerEditor.Save
        Save()
    End Sub

    Private Function KeepOpen() As Boolean Implements PMS.IPayerEditor.CancelClose
        Return CancelClose()
    End Function

    Private Sub CloseAll() Implements PMS.IPayerEditor.CloseMe
        CloseMe()
    End Sub

    Private Sub HideClose() Implements PMS.IPayerEditor.HideCloseButton
        HideCloseButton()
    End Sub

#End Region

End Class
