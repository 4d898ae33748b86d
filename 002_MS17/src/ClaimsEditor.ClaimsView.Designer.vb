Partial Public Class ClaimsEditor
    Inherits CMLibrary.WinPart

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart3()
        Dim GridColumnSortInfo1 As DevExpress.XtraGrid.Columns.GridColumnSortInfo = New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colEMCReceiver1, DevExpress.Data.ColumnSortOrder.Ascending)
        Dim GridColumnSortInfo2 As DevExpress.XtraGrid.Columns.GridColumnSortInfo = New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colClaimNumber, DevExpress.Data.ColumnSortOrder.Ascending)
        Me.GridView1.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {GridColumnSortInfo1, GridColumnSortInfo2})
        Me.GridView1.ViewCaption = "CLAIM STATUS"
        Me.colSend.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colSend.AppearanceHeader.Options.UseFont = True
        Me.colSend.Caption = "Selected"
        Me.colSend.ColumnEdit = Me.ckSend
        Me.colSend.FieldName = "Send"
        Me.colSend.Name = "colSend"
        Me.colSend.OptionsColumn.AllowIncrementalSearch = False
        Me.colSend.Visible = True
        Me.colSend.VisibleIndex = 0
        Me.colSend.Width = 64
        '
        'ckSend
        '
        Me.ckSend.AutoHeight = False
        Me.ckSend.Name = "ckSend"
        '
        'colClaimNumber
        '
        Me.colClaimNumber.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.colClaimNumber.AppearanceHeader.Options.UseFont = True
        Me.colClaimNumber.Caption = "Claim Nbr"
        Me.colClaimNumber.FieldName = "ClaimNumber"
        Me.colClaimNumber.Name = "colClaimNumber"
        Me.colClaimNumber.OptionsColumn.ReadOnly = True
        Me.colClaimNumber.Visible = True
        Me.colClaimNumber.VisibleIndex = 1
        Me.colClaimNumber.Width = 78
        '
        'colChartNumber
        '
        Me.colChartNumber.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.colChartNumber.AppearanceHeader.Options.UseFont = True
        Me.colChartNumber.Caption = "Chart Nbr"
        Me.colChartNumber.FieldName = "ChartNumber"
        Me.colChartNumber.Name = "colChartNumber"
        Me.colChartNumber.OptionsColumn.ReadOnly = True
        Me.colChartNumber.Visible = True
        Me.colChartNumber.VisibleIndex = 2
        Me.colChartNumber.Width = 61
        '
        'colCaseNumber
        '
        Me.colCaseNumber.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.colCaseNumber.AppearanceHeader.Options.UseFont = True
        Me.colCaseNumber.Caption = "Case"
        Me.colCaseNumber.FieldName = "CaseNumber"
        Me.colCaseNumber.Name = "colCaseNumber"
        Me.colCaseNumber.OptionsColumn.ReadOnly = True
        Me.colCaseNumber.Visible = True
        Me.colCaseNumber.VisibleIndex = 3
        Me.colCaseNumber.Width = 49
        '
        'colFullName
        '
        Me.colFullName.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.colFullName.AppearanceHeader.Options.UseFont = True
        Me.colFullName.Caption = "Patient"
        Me.colFullName.FieldName = "FullName"
        Me.colFullName.Name = "colFullName"
        Me.colFullName.OptionsColumn.AllowEdit = False
        Me.colFullName.OptionsColumn.ReadOnly = True
        Me.colFullName.Visible = True
        Me.colFullName.VisibleIndex = 4
        Me.colFullName.Width = 132
        '
        'colEditStatus
        '
        Me.colEditStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colEditStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEditStatus.AppearanceHeader.Options.UseFont = True
        Me.colEditStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colEditStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEditStatus.Caption = "Edit"
        Me.colEditStatus.ColumnEdit = Me.cbEditStatus
        Me.colEditStatus.FieldName = "EditStatus"
        Me.colEditStatus.Name = "colEditStatus"
        Me.colEditStatus.OptionsColumn.AllowFocus = False
        Me.colEditStatus.OptionsColumn.AllowIncrementalSearch = False
        Me.colEditStatus.OptionsColumn.ReadOnly = True
        Me.colEditStatus.Visible = True
        Me.colEditStatus.VisibleIndex = 5
        Me.colEditStatus.Width = 88
        '
        'cbEditStatus
        '
        Me.cbEditStatus.AutoHeight = False
        Me.cbEditStatus.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbEditStatus.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Unknown", "UNK", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Failed", "Fail", 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Unedited", "Unedited", 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Email", "Email", 3), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Success", "Success", 4)})
        Me.cbEditStatus.Name = "cbEditStatus"
        Me.cbEditStatus.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.Never
        Me.cbEditStatus.SmallImages = Me.ImageCollection1
        '
        'colProvider
        '
        Me.colProvider.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colProvider.AppearanceHeader.Options.UseFont = True
        Me.colProvider.Caption = "Provider"
        Me.colProvider.ColumnEdit = Me.lbProviderList
        Me.colProvider.FieldName = "ProviderFK"
        Me.colProvider.Name = "colProvider"
        Me.colProvider.OptionsColumn.AllowIncrementalSearch = False
        Me.colProvider.Visible = True
        Me.colProvider.VisibleIndex = 6
        Me.colProvider.Width = 44
        '
        'lbProviderList
        '
        Me.lbProviderList.AutoHeight = False
        Me.lbProviderList.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbProviderList.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListName", "Name", 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListID", "ID", 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbProviderList.DataSource = Me.ProviderPickListBindingSource
        Me.lbProviderList.DisplayMember = "PickListName"
        Me.lbProviderList.Name = "lbProviderList"
        Me.lbProviderList.ValueMember = "PickListID"
        '
        'ProviderPickListBindingSource
        '
        Me.ProviderPickListBindingSource.DataSource = GetType(MS17.ProviderPickList)
        '
        'colFacility
        '
        Me.colFacility.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colFacility.AppearanceHeader.Options.UseFont = True
        Me.colFacility.Caption = "Facility"
        Me.colFacility.ColumnEdit = Me.lbFacilityList
        Me.colFacility.FieldName = "FacilityFK"
        Me.colFacility.Name = "colFacility"
        Me.colFacility.OptionsColumn.AllowIncrementalSearch = False
        Me.colFacility.ToolTip = "Facility"
        Me.colFacility.Visible = True
        Me.colFacility.VisibleIndex = 7
        Me.colFacility.Width = 55
        '
        'lbFacilityList
        '
        Me.lbFacilityList.AutoHeight = False
        Me.lbFacilityList.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbFacilityList.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListName", "Name", 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListID", "ID", 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbFacilityList.DataSource = Me.FacilityPickListBindingSource
        Me.lbFacilityList.DisplayMember = "PickListName"
        Me.lbFacilityList.Name = "lbFacilityList"
        Me.lbFacilityList.ValueMember = "PickListID"
        '
        'FacilityPickListBindingSource
        '
        Me.FacilityPickListBindingSource.DataSource = GetType(MS17.FacilityPickList)
        '
        'colInsuranceCarrier1
        '
        Me.colInsuranceCarrier1.Caption = "Ins"
        Me.colInsuranceCarrier1.FieldName = "InsuranceCarrier1"
        Me.colInsuranceCarrier1.Name = "colInsuranceCarrier1"
        Me.colInsuranceCarrier1.OptionsColumn.AllowFocus = False
        Me.colInsuranceCarrier1.OptionsColumn.AllowIncrementalSearch = False
        Me.colInsuranceCarrier1.OptionsColumn.ReadOnly = True
        Me.colInsuranceCarrier1.ToolTip = "Insurance Carrier"
        Me.colInsuranceCarrier1.Visible = True
        Me.colInsuranceCarrier1.VisibleIndex = 8
        Me.colInsuranceCarrier1.Width = 46
        '
        'colClaimStatus1
        '
        Me.colClaimStatus1.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colClaimStatus1.AppearanceHeader.Options.UseFont = True
        Me.colClaimStatus1.Caption = "Claim Status"
        Me.colClaimStatus1.ColumnEdit = Me.lbClaimStatusList
        Me.colClaimStatus1.FieldName = "ClaimStatus1"
        Me.colClaimStatus1.Name = "colClaimStatus1"
        Me.colClaimStatus1.OptionsColumn.AllowIncrementalSearch = False
        Me.colClaimStatus1.Visible = True
        Me.colClaimStatus1.VisibleIndex = 9
        Me.colClaimStatus1.Width = 62
        '
        'lbClaimStatusList
        '
        Me.lbClaimStatusList.AutoHeight = False
        Me.lbClaimStatusList.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbClaimStatusList.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListName", "Name", 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListID", "ID", 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbClaimStatusList.DataSource = Me.ClaimStatusPickListBindingSource
        Me.lbClaimStatusList.DisplayMember = "PickListName"
        Me.lbClaimStatusList.Name = "lbClaimStatusList"
        Me.lbClaimStatusList.ValueMember = "PickListID"
        '
        'ClaimStatusPickListBindingSource
        '
        Me.ClaimStatusPickListBindingSource.DataSource = GetType(MS17.ClaimStatusPickList)
        '
        'colPrimaryBillingMethod
        '
        Me.colPrimaryBillingMethod.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colPrimaryBillingMethod.AppearanceHeader.Options.UseFont = True
        Me.colPrimaryBillingMethod.Caption = "Bl. Method"
        Me.colPrimaryBillingMethod.ColumnEdit = Me.lbBillingMethod
        Me.colPrimaryBillingMethod.FieldName = "PrimaryBillingMethod"
        Me.colPrimaryBillingMethod.Name = "colPrimaryBillingMethod"
        Me.colPrimaryBillingMethod.OptionsColumn.AllowIncrementalSearch = False
        Me.colPrimaryBillingMethod.ToolTip = "Billing Method"
        Me.colPrimaryBillingMethod.Visible = True
        Me.colPrimaryBillingMethod.VisibleIndex = 10
        Me.colPrimaryBillingMethod.Width = 59
        '
        'lbBillingMethod
        '
        Me.lbBillingMethod.AutoHeight = False
        Me.lbBillingMethod.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbBillingMethod.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListName", "Name", 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListID", "ID", 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbBillingMethod.DataSource = Me.BillingMethodPickListBindingSource
        Me.lbBillingMethod.DisplayMember = "PickListName"
        Me.lbBillingMethod.Name = "lbBillingMethod"
        Me.lbBillingMethod.ValueMember = "PickListID"
        '
        'BillingMethodPickListBindingSource
        '
        Me.BillingMethodPickListBindingSource.DataSource = GetType(MS17.BillingMethodPickList)
        '
        'colBatchNumber1
        '
        Me.colBatchNumber1.Caption = "Batch #"
        Me.colBatchNumber1.FieldName = "BatchNumber1"
        Me.colBatchNumber1.Name = "colBatchNumber1"
        Me.colBatchNumber1.OptionsColumn.AllowFocus = False
        Me.colBatchNumber1.OptionsColumn.AllowIncrementalSearch = False
        Me.colBatchNumber1.OptionsColumn.ReadOnly = True
        Me.colBatchNumber1.Visible = True
        Me.colBatchNumber1.VisibleIndex = 11
        Me.colBatchNumber1.Width = 58
        '
        'colPrimaryBillingDate
        '
        Me.colPrimaryBillingDate.Caption = "Bl. date"
        Me.colPrimaryBillingDate.DisplayFormat.FormatString = "d"
        Me.colPrimaryBillingDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colPrimaryBillingDate.FieldName = "PrimaryBillingDate"
        Me.colPrimaryBillingDate.Name = "colPrimaryBillingDate"
        Me.colPrimaryBillingDate.OptionsColumn.AllowFocus = False
        Me.colPrimaryBillingDate.OptionsColumn.AllowIncrementalSearch = False
        Me.colPrimaryBillingDate.OptionsColumn.ReadOnly = True
        Me.colPrimaryBillingDate.ToolTip = "Billing Date"
        Me.colPrimaryBillingDate.Visible = True
        Me.colPrimaryBillingDate.VisibleIndex = 12
        Me.colPrimaryBillingDate.Width = 69
        '
        'colInsuranceCarrier2
        '
        Me.colInsuranceCarrier2.Caption = "Ins"
        Me.colInsuranceCarrier2.FieldName = "InsuranceCarrier2"
        Me.colInsuranceCarrier2.Name = "colInsuranceCarrier2"
        Me.colInsuranceCarrier2.OptionsColumn.AllowFocus = False
        Me.colInsuranceCarrier2.OptionsColumn.AllowIncrementalSearch = False
        Me.colInsuranceCarrier2.OptionsColumn.ReadOnly = True
        Me.colInsuranceCarrier2.Visible = True
        Me.colInsuranceCarrier2.VisibleIndex = 13
        Me.colInsuranceCarrier2.Width = 46
        '
        'colClaimStatus2
        '
        Me.colClaimStatus2.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colClaimStatus2.AppearanceHeader.Options.UseFont = True
        Me.colClaimStatus2.Caption = "Claim Status"
        Me.colClaimStatus2.ColumnEdit = Me.lbClaimStatusList
        Me.colClaimStatus2.FieldName = "ClaimStatus2"
        Me.colClaimStatus2.Name = "colClaimStatus2"
        Me.colClaimStatus2.OptionsColumn.AllowIncrementalSearch = False
        Me.colClaimStatus2.Visible = True
        Me.colClaimStatus2.VisibleIndex = 14
        Me.colClaimStatus2.Width = 62
        '
        'colSecondaryBillingMethod
        '
        Me.colSecondaryBillingMethod.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colSecondaryBillingMethod.AppearanceHeader.Options.UseFont = True
        Me.colSecondaryBillingMethod.Caption = "Bl. Method"
        Me.colSecondaryBillingMethod.ColumnEdit = Me.lbBillingMethod
        Me.colSecondaryBillingMethod.FieldName = "SecondaryBillingMethod"
        Me.colSecondaryBillingMethod.Name = "colSecondaryBillingMethod"
        Me.colSecondaryBillingMethod.OptionsColumn.AllowIncrementalSearch = False
        Me.colSecondaryBillingMethod.ToolTip = "Billing Method"
        Me.colSecondaryBillingMethod.Visible = True
        Me.colSecondaryBillingMethod.VisibleIndex = 15
        Me.colSecondaryBillingMethod.Width = 59
        '
        'colBatchNumber2
        '
        Me.colBatchNumber2.Caption = "Batch #"
        Me.colBatchNumber2.FieldName = "BatchNumber2"
        Me.colBatchNumber2.Name = "colBatchNumber2"
        Me.colBatchNumber2.OptionsColumn.AllowFocus = False
        Me.colBatchNumber2.OptionsColumn.AllowIncrementalSearch = False
        Me.colBatchNumber2.OptionsColumn.ReadOnly = True
        Me.colBatchNumber2.Visible = True
        Me.colBatchNumber2.VisibleIndex = 16
        Me.colBatchNumber2.Width = 58
        '
        'colSecondaryBillingDate
        '
        Me.colSecondaryBillingDate.Caption = "Bl. date"
        Me.colSecondaryBillingDate.DisplayFormat.FormatString = "d"
        Me.colSecondaryBillingDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colSecondaryBillingDate.FieldName = "SecondaryBillingDate"
        Me.colSecondaryBillingDate.Name = "colSecondaryBillingDate"
        Me.colSecondaryBillingDate.OptionsColumn.AllowFocus = False
        Me.colSecondaryBillingDate.OptionsColumn.AllowIncrementalSearch = False
        Me.colSecondaryBillingDate.OptionsColumn.ReadOnly = True
        Me.colSecondaryBillingDate.Visible = True
        Me.colSecondaryBillingDate.VisibleIndex = 17
        Me.colSecondaryBillingDate.Width = 69
        '
        'colEMCReceiver2
        '
        Me.colEMCReceiver2.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colEMCReceiver2.AppearanceHeader.Options.UseFont = True
        Me.colEMCReceiver2.Caption = "EMC Receiver"
        Me.colEMCReceiver2.ColumnEdit = Me.lbReceiverList
        Me.colEMCReceiver2.FieldName = "EMCReceiver2"
        Me.colEMCReceiver2.Name = "colEMCReceiver2"
        Me.colEMCReceiver2.OptionsColumn.AllowIncrementalSearch = False
        Me.colEMCReceiver2.Visible = True
        Me.colEMCReceiver2.VisibleIndex = 18
        Me.colEMCReceiver2.Width = 53
        '
        'lbReceiverList
        '
        Me.lbReceiverList.AutoHeight = False
        Me.lbReceiverList.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbReceiverList.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListName", "Name", 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListID", "ID", 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbReceiverList.DataSource = Me.ReceiverPickListBindingSource
        Me.lbReceiverList.DisplayMember = "PickListName"
        Me.lbReceiverList.Name = "lbReceiverList"
        Me.lbReceiverList.ValueMember = "PickListID"
        '
        'ReceiverPickListBindingSource
        '
        Me.ReceiverPickListBindingSource.DataSource = GetType(MS17.ReceiverPickList)
        '
        'colDiagnosisCode1
        '
        Me.colDiagnosisCode1.Caption = "ICD #1"
        Me.colDiagnosisCode1.FieldName = "DiagnosisCode1"
        Me.colDiagnosisCode1.Name = "colDiagnosisCode1"
        Me.colDiagnosisCode1.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode1.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode1.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode1.Visible = True
        Me.colDiagnosisCode1.VisibleIndex = 19
        Me.colDiagnosisCode1.Width = 52
        '
        'colDiagnosisCode2
        '
        Me.colDiagnosisCode2.Caption = "ICD #2"
        Me.colDiagnosisCode2.FieldName = "DiagnosisCode2"
        Me.colDiagnosisCode2.Name = "colDiagnosisCode2"
        Me.colDiagnosisCode2.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode2.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode2.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode2.Visible = True
        Me.colDiagnosisCode2.VisibleIndex = 20
        Me.colDiagnosisCode2.Width = 52
        '
        'colDiagnosisCode3
        '
        Me.colDiagnosisCode3.Caption = "ICD #3"
        Me.colDiagnosisCode3.FieldName = "DiagnosisCode3"
        Me.colDiagnosisCode3.Name = "colDiagnosisCode3"
        Me.colDiagnosisCode3.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode3.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode3.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode3.Visible = True
        Me.colDiagnosisCode3.VisibleIndex = 21
        Me.colDiagnosisCode3.Width = 52
        '
        'colDiagnosisCode4
        '
        Me.colDiagnosisCode4.Caption = "ICD #4"
        Me.colDiagnosisCode4.FieldName = "DiagnosisCode4"
        Me.colDiagnosisCode4.Name = "colDiagnosisCode4"
        Me.colDiagnosisCode4.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode4.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode4.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode4.Visible = True
        Me.colDiagnosisCode4.VisibleIndex = 22
        Me.colDiagnosisCode4.Width = 52
        '
        'colInsuranceCarrier3
        '
        Me.colInsuranceCarrier3.Caption = "Ins"
        Me.colInsuranceCarrier3.FieldName = "InsuranceCarrier3"
        Me.colInsuranceCarrier3.Name = "colInsuranceCarrier3"
        Me.colInsuranceCarrier3.OptionsColumn.AllowFocus = False
        Me.colInsuranceCarrier3.OptionsColumn.AllowIncrementalSearch = False
        Me.colInsuranceCarrier3.OptionsColumn.ReadOnly = True
        Me.colInsuranceCarrier3.Width = 46
        '
        'colClaimStatus3
        '
        Me.colClaimStatus3.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colClaimStatus3.AppearanceHeader.Options.UseFont = True
        Me.colClaimStatus3.Caption = "Claim Status"
        Me.colClaimStatus3.ColumnEdit = Me.lbClaimStatusList
        Me.colClaimStatus3.FieldName = "ClaimStatus3"
        Me.colClaimStatus3.Name = "colClaimStatus3"
        Me.colClaimStatus3.OptionsColumn.AllowIncrementalSearch = False
        Me.colClaimStatus3.Width = 62
        '
        'colTertiaryBillingMethod
        '
        Me.colTertiaryBillingMethod.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colTertiaryBillingMethod.AppearanceHeader.Options.UseFont = True
        Me.colTertiaryBillingMethod.Caption = "Bl. Method"
        Me.colTertiaryBillingMethod.ColumnEdit = Me.lbBillingMethod
        Me.colTertiaryBillingMethod.FieldName = "TertiaryBillingMethod"
        Me.colTertiaryBillingMethod.Name = "colTertiaryBillingMethod"
        Me.colTertiaryBillingMethod.OptionsColumn.AllowIncrementalSearch = False
        Me.colTertiaryBillingMethod.ToolTip = "Billing Method"
        Me.colTertiaryBillingMethod.Width = 59
        '
        'colBatchNumber3
        '
        Me.colBatchNumber3.Caption = "Batch #"
        Me.colBatchNumber3.FieldName = "BatchNumber3"
        Me.colBatchNumber3.Name = "colBatchNumber3"
        Me.colBatchNumber3.OptionsColumn.AllowFocus = False
        Me.colBatchNumber3.OptionsColumn.AllowIncrementalSearch = False
        Me.colBatchNumber3.OptionsColumn.ReadOnly = True
        Me.colBatchNumber3.Width = 58
        '
        'colTertiaryBillingDate
        '
        Me.colTertiaryBillingDate.Caption = "Bl. date"
        Me.colTertiaryBillingDate.DisplayFormat.FormatString = "d"
        Me.colTertiaryBillingDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colTertiaryBillingDate.FieldName = "TertiaryBillingDate"
        Me.colTertiaryBillingDate.Name = "colTertiaryBillingDate"
        Me.colTertiaryBillingDate.OptionsColumn.AllowFocus = False
        Me.colTertiaryBillingDate.OptionsColumn.AllowIncrementalSearch = False
        Me.colTertiaryBillingDate.OptionsColumn.ReadOnly = True
        Me.colTertiaryBillingDate.ToolTip = "Billing Date"
        Me.colTertiaryBillingDate.Width = 69
        '
        'colDateCreated
        '
        Me.colDateCreated.Caption = "Created"
        Me.colDateCreated.DisplayFormat.FormatString = "d"
        Me.colDateCreated.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDateCreated.FieldName = "DateCreated"
        Me.colDateCreated.Name = "colDateCreated"
        Me.colDateCreated.OptionsColumn.AllowFocus = False
        Me.colDateCreated.OptionsColumn.AllowIncrementalSearch = False
        Me.colDateCreated.OptionsColumn.ReadOnly = True
        Me.colDateCreated.Width = 61
        '
        'colServiceFrom
        '
        Me.colServiceFrom.Caption = "Dt Svcd"
        Me.colServiceFrom.FieldName = "ServiceFrom"
        Me.colServiceFrom.Name = "colServiceFrom"
        Me.colServiceFrom.OptionsColumn.AllowEdit = False
        Me.colServiceFrom.OptionsColumn.AllowFocus = False
        Me.colServiceFrom.OptionsColumn.AllowIncrementalSearch = False
        Me.colServiceFrom.OptionsColumn.ShowInCustomizationForm = False
        Me.colServiceFrom.Width = 73
        '
        'colTertiarySubmissionCount
        '
        Me.colTertiarySubmissionCount.Caption = "3rd Sub Cnt"
        Me.colTertiarySubmissionCount.FieldName = "TertiarySubmissionCount"
        Me.colTertiarySubmissionCount.Name = "colTertiarySubmissionCount"
        Me.colTertiarySubmissionCount.OptionsColumn.AllowFocus = False
        Me.colTertiarySubmissionCount.OptionsColumn.AllowIncrementalSearch = False
        Me.colTertiarySubmissionCount.OptionsColumn.ReadOnly = True
        Me.colTertiarySubmissionCount.Width = 60
        '
        'colIsEdited
        '
        Me.colIsEdited.Caption = "Edited"
        Me.colIsEdited.FieldName = "IsEdited"
        Me.colIsEdited.Name = "colIsEdited"
        Me.colIsEdited.OptionsColumn.AllowEdit = False
        Me.colIsEdited.OptionsColumn.AllowFocus = False
        Me.colIsEdited.OptionsColumn.AllowIncrementalSearch = False
        Me.colIsEdited.OptionsColumn.ReadOnly = True
        Me.colIsEdited.OptionsColumn.ShowInCustomizationForm = False
        Me.colIsEdited.Width = 50
        '
        'colActiveReceiver
        '
        Me.colActiveReceiver.Caption = "Active Receiver"
        Me.colActiveReceiver.FieldName = "ActiveReceiver"
        Me.colActiveReceiver.Name = "colActiveReceiver"
        Me.colActiveReceiver.Width = 97
        '
        'colIndicator1
        '
        Me.colIndicator1.Caption = "Indicator #1"
        Me.colIndicator1.FieldName = "Indicator1"
        Me.colIndicator1.Name = "colIndicator1"
        Me.colIndicator1.OptionsColumn.AllowFocus = False
        Me.colIndicator1.OptionsColumn.AllowIncrementalSearch = False
        Me.colIndicator1.OptionsColumn.ReadOnly = True
        Me.colIndicator1.Width = 71
        '
        'colBillingCode
        '
        Me.colBillingCode.Caption = "Bl. Code"
        Me.colBillingCode.FieldName = "BillingCode"
        Me.colBillingCode.Name = "colBillingCode"
        Me.colBillingCode.OptionsColumn.AllowFocus = False
        Me.colBillingCode.OptionsColumn.AllowIncrementalSearch = False
        Me.colBillingCode.OptionsColumn.ReadOnly = True
        Me.colBillingCode.Width = 76
        '
        'colEMCReceiver1
        '
        Me.colEMCReceiver1.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colEMCReceiver1.AppearanceHeader.Options.UseFont = True
        Me.colEMCReceiver1.Caption = "EMC Receiver"
        Me.colEMCReceiver1.ColumnEdit = Me.lbReceiverList
        Me.colEMCReceiver1.FieldName = "EMCReceiver1"
        Me.colEMCReceiver1.Name = "colEMCReceiver1"
        Me.colEMCReceiver1.OptionsColumn.AllowIncrementalSearch = False
        Me.colEMCReceiver1.Width = 66
        '
        'colEMCReceiver3
        '
        Me.colEMCReceiver3.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colEMCReceiver3.AppearanceHeader.Options.UseFont = True
        Me.colEMCReceiver3.Caption = "EMC Receiver"
        Me.colEMCReceiver3.ColumnEdit = Me.lbReceiverList
        Me.colEMCReceiver3.FieldName = "EMCReceiver3"
        Me.colEMCReceiver3.Name = "colEMCReceiver3"
        Me.colEMCReceiver3.OptionsColumn.AllowIncrementalSearch = False
        Me.colEMCReceiver3.Width = 53
        '
        'colEditsPassed
        '
        Me.colEditsPassed.Caption = "Edits Pass"
        Me.colEditsPassed.FieldName = "EditsPassed"
        Me.colEditsPassed.Name = "colEditsPassed"
        Me.colEditsPassed.OptionsColumn.AllowFocus = False
        Me.colEditsPassed.OptionsColumn.AllowIncrementalSearch = False
        Me.colEditsPassed.OptionsColumn.ReadOnly = True
        Me.colEditsPassed.Width = 61
        '
        'colPrimarySubmissionCount
        '
        Me.colPrimarySubmissionCount.Caption = "1st Sub Cnt"
        Me.colPrimarySubmissionCount.FieldName = "PrimarySubmissionCount"
        Me.colPrimarySubmissionCount.Name = "colPrimarySubmissionCount"
        Me.colPrimarySubmissionCount.OptionsColumn.AllowFocus = False
        Me.colPrimarySubmissionCount.OptionsColumn.AllowIncrementalSearch = False
        Me.colPrimarySubmissionCount.OptionsColumn.ReadOnly = True
        Me.colPrimarySubmissionCount.Width = 60
        '
        'colDateModified
        '
        Me.colDateModified.Caption = "Date Modified"
        Me.colDateModified.DisplayFormat.FormatString = "d"
        Me.colDateModified.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDateModified.FieldName = "DateModified"
        Me.colDateModified.Name = "colDateModified"
        Me.colDateModified.OptionsColumn.AllowFocus = False
        Me.colDateModified.OptionsColumn.AllowIncrementalSearch = False
        Me.colDateModified.OptionsColumn.ReadOnly = True
        Me.colDateModified.Width = 100
        '
        'colUserCode
        '
        Me.colUserCode.Caption = "User"
        Me.colUserCode.FieldName = "UserCode"
        Me.colUserCode.Name = "colUserCode"
        Me.colUserCode.OptionsColumn.AllowFocus = False
        Me.colUserCode.OptionsColumn.AllowIncrementalSearch = False
        Me.colUserCode.OptionsColumn.ReadOnly = True
        Me.colUserCode.Width = 44
        '
        'colFrequencyType
        '
        Me.colFrequencyType.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colFrequencyType.AppearanceHeader.Options.UseFont = True
        Me.colFrequencyType.Caption = "Submission Type"
        Me.colFrequencyType.ColumnEdit = Me.tbGeneralText
        Me.colFrequencyType.DisplayFormat.FormatString = "g"
        Me.colFrequencyType.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colFrequencyType.FieldName = "FrequencyType"
        Me.colFrequencyType.Name = "colFrequencyType"
        Me.colFrequencyType.OptionsColumn.AllowIncrementalSearch = False
        Me.colFrequencyType.Width = 71
        '
        'tbGeneralText
        '
        Me.tbGeneralText.AutoHeight = False
        Me.tbGeneralText.Name = "tbGeneralText"
        '
        'colFirstName
        '
        Me.colFirstName.Caption = "First Name"
        Me.colFirstName.FieldName = "FirstName"
        Me.colFirstName.Name = "colFirstName"
        Me.colFirstName.OptionsColumn.AllowFocus = False
        Me.colFirstName.OptionsColumn.AllowIncrementalSearch = False
        Me.colFirstName.OptionsColumn.ReadOnly = True
        Me.colFirstName.Width = 73
        '
        'colInitialBillingDate3
        '
        Me.colInitialBillingDate3.Caption = "Ini. Bl. Date 3"
        Me.colInitialBillingDate3.DisplayFormat.FormatString = "d"
        Me.colInitialBillingDate3.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colInitialBillingDate3.FieldName = "InitialBillingDate3"
        Me.colInitialBillingDate3.Name = "colInitialBillingDate3"
        Me.colInitialBillingDate3.OptionsColumn.AllowFocus = False
        Me.colInitialBillingDate3.OptionsColumn.AllowIncrementalSearch = False
        Me.colInitialBillingDate3.OptionsColumn.ReadOnly = True
        Me.colInitialBillingDate3.ToolTip = "Initial billing date for tertiary claim."
        Me.colInitialBillingDate3.Width = 86
        '
        'colInitialBillingDate2
        '
        Me.colInitialBillingDate2.Caption = "Ini. Bl. Date 2"
        Me.colInitialBillingDate2.DisplayFormat.FormatString = "d"
        Me.colInitialBillingDate2.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colInitialBillingDate2.FieldName = "InitialBillingDate2"
        Me.colInitialBillingDate2.Name = "colInitialBillingDate2"
        Me.colInitialBillingDate2.OptionsColumn.AllowFocus = False
        Me.colInitialBillingDate2.OptionsColumn.AllowIncrementalSearch = False
        Me.colInitialBillingDate2.OptionsColumn.ReadOnly = True
        Me.colInitialBillingDate2.ToolTip = "Initial billing date for secondary claim."
        Me.colInitialBillingDate2.Width = 86
        '
        'colInitialBillingDate1
        '
        Me.colInitialBillingDate1.Caption = "Ini. Bl. Date 1"
        Me.colInitialBillingDate1.DisplayFormat.FormatString = "d"
        Me.colInitialBillingDate1.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colInitialBillingDate1.FieldName = "InitialBillingDate1"
        Me.colInitialBillingDate1.Name = "colInitialBillingDate1"
        Me.colInitialBillingDate1.OptionsColumn.AllowFocus = False
        Me.colInitialBillingDate1.OptionsColumn.AllowIncrementalSearch = False
        Me.colInitialBillingDate1.OptionsColumn.ReadOnly = True
        Me.colInitialBillingDate1.ToolTip = "Initial billing date for primary claim."
        Me.colInitialBillingDate1.Width = 86
        '
        'colPlaceOfService
        '
        Me.colPlaceOfService.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline)
        Me.colPlaceOfService.AppearanceHeader.Options.UseFont = True
        Me.colPlaceOfService.Caption = "POS"
        Me.colPlaceOfService.ColumnEdit = Me.lbPoSList
        Me.colPlaceOfService.FieldName = "PlaceOfService"
        Me.colPlaceOfService.Name = "colPlaceOfService"
        Me.colPlaceOfService.OptionsColumn.AllowIncrementalSearch = False
        Me.colPlaceOfService.Width = 40
        '
        'lbPoSList
        '
        Me.lbPoSList.AutoHeight = False
        Me.lbPoSList.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbPoSList.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListName", "Name", 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("PickListID", "ID", 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbPoSList.DataSource = Me.PoSPickListBindingSource
        Me.lbPoSList.DisplayMember = "PickListName"
        Me.lbPoSList.Name = "lbPoSList"
        Me.lbPoSList.ValueMember = "PickListID"
        '
        'PoSPickListBindingSource
        '
        Me.PoSPickListBindingSource.DataSource = GetType(CMLibrary.PoSPickList)
        '
        'colMiddleInitial
        '
        Me.colMiddleInitial.Caption = "MI"
        Me.colMiddleInitial.FieldName = "MiddleInitial"
        Me.colMiddleInitial.Name = "colMiddleInitial"
        Me.colMiddleInitial.OptionsColumn.AllowFocus = False
        Me.colMiddleInitial.OptionsColumn.AllowIncrementalSearch = False
        Me.colMiddleInitial.OptionsColumn.ReadOnly = True
        Me.colMiddleInitial.Width = 34
        '
        'colSecondarySubmissionCount
        '
        Me.colSecondarySubmissionCount.Caption = "2nd Sub Cnt"
        Me.colSecondarySubmissionCount.FieldName = "SecondarySubmissionCount"
        Me.colSecondarySubmissionCount.Name = "colSecondarySubmissionCount"
        Me.colSecondarySubmissionCount.OptionsColumn.AllowFocus = False
        Me.colSecondarySubmissionCount.OptionsColumn.AllowIncrementalSearch = False
        Me.colSecondarySubmissionCount.OptionsColumn.ReadOnly = True
        Me.colSecondarySubmissionCount.ToolTip = "Secondary Submission Count"
        Me.colSecondarySubmissionCount.Width = 60
        '
        'colLastName
        '
        Me.colLastName.Caption = "Last Name"
        Me.colLastName.FieldName = "LastName"
        Me.colLastName.Name = "colLastName"
        Me.colLastName.OptionsColumn.AllowFocus = False
        Me.colLastName.OptionsColumn.AllowIncrementalSearch = False
        Me.colLastName.OptionsColumn.ReadOnly = True
        Me.colLastName.Width = 82
        '
        'colComment
        '
        Me.colComment.Caption = "Comment"
        Me.colComment.FieldName = "Comment"
        Me.colComment.Name = "colComment"
        Me.colComment.OptionsColumn.AllowFocus = False
        Me.colComment.OptionsColumn.AllowIncrementalSearch = False
        Me.colComment.OptionsColumn.ReadOnly = True
        Me.colComment.Width = 67
        '
        'colDiagnosisCode5
        '
        Me.colDiagnosisCode5.Caption = "ICD #5"
        Me.colDiagnosisCode5.FieldName = "DiagnosisCode5"
        Me.colDiagnosisCode5.Name = "colDiagnosisCode5"
        Me.colDiagnosisCode5.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode5.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode5.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode5.Width = 52
        '
        'colDiagnosisCode6
        '
        Me.colDiagnosisCode6.Caption = "ICD #6"
        Me.colDiagnosisCode6.FieldName = "DiagnosisCode6"
        Me.colDiagnosisCode6.Name = "colDiagnosisCode6"
        Me.colDiagnosisCode6.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode6.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode6.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode6.Width = 52
        '
        'colDiagnosisCode7
        '
        Me.colDiagnosisCode7.Caption = "ICD #7"
        Me.colDiagnosisCode7.FieldName = "DiagnosisCode7"
        Me.colDiagnosisCode7.Name = "colDiagnosisCode7"
        Me.colDiagnosisCode7.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode7.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode7.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode7.Width = 52
        '
        'colDiagnosisCode8
        '
        Me.colDiagnosisCode8.Caption = "ICD #8"
        Me.colDiagnosisCode8.FieldName = "DiagnosisCode8"
        Me.colDiagnosisCode8.Name = "colDiagnosisCode8"
        Me.colDiagnosisCode8.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode8.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode8.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode8.Width = 52
        '
        'colDiagnosisCode9
        '
        Me.colDiagnosisCode9.Caption = "ICD #9"
        Me.colDiagnosisCode9.FieldName = "DiagnosisCode9"
        Me.colDiagnosisCode9.Name = "colDiagnosisCode9"
        Me.colDiagnosisCode9.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode9.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode9.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode9.Width = 52
        '
        'colDiagnosisCode10
        '
        Me.colDiagnosisCode10.Caption = "ICD 10"
        Me.colDiagnosisCode10.FieldName = "DiagnosisCode10"
        Me.colDiagnosisCode10.Name = "colDiagnosisCode10"
        Me.colDiagnosisCode10.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode10.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode10.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode10.Width = 58
        '
        'colDiagnosisCode11
        '
        Me.colDiagnosisCode11.Caption = "ICD #11"
        Me.colDiagnosisCode11.FieldName = "DiagnosisCode11"
        Me.colDiagnosisCode11.Name = "colDiagnosisCode11"
        Me.colDiagnosisCode11.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode11.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode11.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode11.Width = 58
        '
        'colDiagnosisCode12
        '
        Me.colDiagnosisCode12.Caption = "ICD #12"
        Me.colDiagnosisCode12.FieldName = "DiagnosisCode12"
        Me.colDiagnosisCode12.Name = "colDiagnosisCode12"
        Me.colDiagnosisCode12.OptionsColumn.AllowFocus = False
        Me.colDiagnosisCode12.OptionsColumn.AllowIncrementalSearch = False
        Me.colDiagnosisCode12.OptionsColumn.ReadOnly = True
        Me.colDiagnosisCode12.Width = 58
        '
        'cbBillingMethod
        '
        Me.cbBillingMethod.AutoHeight = False
        Me.cbBillingMethod.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbBillingMethod.CharacterCasing = CharacterCasing.Upper
    End Sub

End Class
