Imports DevExpress.XtraEditors

''' <summary>
''' The code of the claims editor (missing from the tree; written from PMS.IClaimsEditor and the
''' lists the designer binds): GetList shows a receiver's claims with their lines, history and edits,
''' Save writes the edited claims, and closing asks to save unsaved edits.
''' </summary>
Partial Public Class ClaimsEditor

    Protected Overrides Function GetIdValue() As Object
        Return "Claims Editor"
    End Function

    ''' <summary>Loads the claims sent first to the receiver ("" for all) and the editor's pick lists.</summary>
    Public Sub GetList(ByVal receiverCode As String) Implements PMS.IClaimsEditor.GetList
        mReceiverList = ReceiverPickList.GetList
        mClaimStatusList = ClaimStatusPickList.GetList
        ReceiverPickListBindingSource.DataSource = mReceiverList
        ClaimStatusPickListBindingSource.DataSource = mClaimStatusList
        ProviderPickListBindingSource.DataSource = ProviderPickList.GetList
        FacilityPickListBindingSource.DataSource = FacilityPickList.GetList
        BillingMethodPickListBindingSource.DataSource = BillingMethodPickList.GetList
        mClaimList = Claims.GetList(receiverCode)
        ClaimsBindingSource.DataSource = mClaimList
    End Sub

    Public Overrides ReadOnly Property IsDirty() As Boolean Implements PMS.IClaimsEditor.IsDirty
        Get
            Return mClaimList IsNot Nothing AndAlso mClaimList.IsDirty
        End Get
    End Property

    Public Sub Save() Implements PMS.IClaimsEditor.Save
        If mClaimList Is Nothing Then Return
        ClaimsBindingSource.EndEdit()
        mClaimList.Save()
    End Sub

    ''' <summary>Asks to save unsaved edits; True (keep the panel) on Cancel.</summary>
    Public Overrides Function CancelClose() As Boolean Implements PMS.IClaimsEditor.CancelClose
        If Not IsDirty Then Return False
        Select Case XtraMessageBox.Show("Save the changes to the claims?", "Claims Editor", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Yes
                Save()
                Return False
            Case DialogResult.No
                Return False
        End Select
        Return True
    End Function

    Public Overrides Sub CloseMe() Implements PMS.IClaimsEditor.CloseMe
        MyBase.CloseMe()
    End Sub

End Class
