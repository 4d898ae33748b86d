Partial Class ClaimsEditor
    Inherits CMLibrary.WinPart

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Protected Overridable Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClaimsEditor))
        Me.ServicesView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.colEditStatus1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.cbServiceEditStatus = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
        Me.ImageCollection1 = New DevExpress.Utils.ImageCollection(Me.components)
        Me.colDateFrom = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDateTo = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colProcedureCode = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colModifier1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colModifier2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colModifier3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colModifier4 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colUnits = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAmount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis4 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAttendingProvider = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPlaceOfService1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colNDCCode = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colProcedureDescription = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEntryNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance1AmountPaid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance2AmountPaid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance3AmountPaid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAdjustmentAmount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colGuarantorAmountPaid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBalance = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBilledToInsured1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBilledToInsured2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBilledToInsured3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colIsEdited1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEditsPassed1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis5 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis6 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis7 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis8 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis9 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis10 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis11 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis12 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAcceptAssignment1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAcceptAssignment2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAcceptAssignment3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colGuarantorPaid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance1Paid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance2Paid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance3Paid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colGuarantorResponsible = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance1Responsible = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance2Responsible = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsurance3Responsible = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAttorneyPaid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPrincipal_Procedure = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAttorneyResponsible = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCopayment_Required = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCopayment_Paid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPrimary_UB_Not_Covered = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSecondary_UB_Not_Covered = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTertiary_UB_Not_Covered = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDateofFirstStatement = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDateofSecondStatement = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDateofLastStatement = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colVisitNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colVisitTotalinSeries = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colMinutes = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAttorneyAmountPaid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colAllowedAmount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colUnappliedAmount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCopayment_Expected_Amount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCopayment_Amount_Paid = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colNDCUnitPrice = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colNDCUnitCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPurchSvcAmt = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDepositID = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colStatementNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colQuantity = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDocumentNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDescription = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsuranceCategory = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTypeofService = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colVisitSeriesID = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDocumentationType = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDocumentation = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis1Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis2Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis3Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis4Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_5_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_6_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_7_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_8_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_9_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_10_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_11_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_12_Description = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code5 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code6 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code7 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code8 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code9 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code10 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code11 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code12 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code1_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code2_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code3_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code4_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code5_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code6_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code7_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code8_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code9_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code10_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code11_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosis_Code12_POA = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colNDCUnitMeasurement = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colNDCPrescriptionNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colNDCRefIDQualifier = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colClaimRejectionCode = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCopay_Status_Code = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colQuantity_Qualifier = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPrimary_RunID = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSecondary_RunID = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTertiary_RunID = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colUB04_Box49 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colImmunizationBatchNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.ClaimsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.HistorysView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.colActivityDate = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEMCReceiver = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colGroup = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colUserCode1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEntryNumber1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInterchange = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colClaimNumber1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colActivityType = New DevExpress.XtraGrid.Columns.GridColumn
        Me.lbHistoryActivityType = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.HistoryActivityTypeBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.colHistRef = New DevExpress.XtraGrid.Columns.GridColumn
        Me.leHistRef = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
        Me.EditsView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.colMessage = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSource = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSeverity = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colReference = New DevExpress.XtraGrid.Columns.GridColumn
        Me.leReference = New DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.colSend = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ckSend = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
        Me.colClaimNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colChartNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCaseNumber = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFullName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEditStatus = New DevExpress.XtraGrid.Columns.GridColumn
        Me.cbEditStatus = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
        Me.colProvider = New DevExpress.XtraGrid.Columns.GridColumn
        Me.lbProviderList = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.ProviderPickListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.colFacility = New DevExpress.XtraGrid.Columns.GridColumn
        Me.lbFacilityList = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.FacilityPickListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.colInsuranceCarrier1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colClaimStatus1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.lbClaimStatusList = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.ClaimStatusPickListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.colPrimaryBillingMethod = New DevExpress.XtraGrid.Columns.GridColumn
        Me.lbBillingMethod = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.BillingMethodPickListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.colBatchNumber1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPrimaryBillingDate = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsuranceCarrier2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colClaimStatus2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSecondaryBillingMethod = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBatchNumber2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSecondaryBillingDate = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEMCReceiver2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.lbReceiverList = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.ReceiverPickListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.colDiagnosisCode1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode4 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInsuranceCarrier3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colClaimStatus3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTertiaryBillingMethod = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBatchNumber3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTertiaryBillingDate = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDateCreated = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colServiceFrom = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTertiarySubmissionCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colIsEdited = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colActiveReceiver = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colIndicator1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBillingCode = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEMCReceiver1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEMCReceiver3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colEditsPassed = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPrimarySubmissionCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDateModified = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colUserCode = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colFrequencyType = New DevExpress.XtraGrid.Columns.GridColumn
        Me.tbGeneralText = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.colFirstName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInitialBillingDate3 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInitialBillingDate2 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInitialBillingDate1 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colPlaceOfService = New DevExpress.XtraGrid.Columns.GridColumn
        Me.lbPoSList = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.PoSPickListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.colMiddleInitial = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colSecondarySubmissionCount = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colLastName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colComment = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode5 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode6 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode7 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode8 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode9 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode10 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode11 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDiagnosisCode12 = New DevExpress.XtraGrid.Columns.GridColumn
        Me.cbBillingMethod = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox
        Me.ImageCollection2 = New DevExpress.Utils.ImageCollection(Me.components)
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.mnClaimsEditor = New DevExpress.XtraBars.Bar
        Me.btLabel = New DevExpress.XtraBars.BarStaticItem
        Me.mnuSelect = New DevExpress.XtraBars.BarSubItem
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem
        Me.btPrimaryReady = New DevExpress.XtraBars.BarButtonItem
        Me.btPrimaryNotDone = New DevExpress.XtraBars.BarButtonItem
        Me.cbPriStatus = New DevExpress.XtraBars.BarEditItem
        Me.lbPriStatus = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.BarSubItem2 = New DevExpress.XtraBars.BarSubItem
        Me.btSecondaryReady = New DevExpress.XtraBars.BarButtonItem
        Me.btSecondaryNotDone = New DevExpress.XtraBars.BarButtonItem
        Me.cbSecStatus = New DevExpress.XtraBars.BarEditItem
        Me.lbSecStatus = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.BarSubItem3 = New DevExpress.XtraBars.BarSubItem
        Me.btAllReady = New DevExpress.XtraBars.BarButtonItem
        Me.btAllNotDone = New DevExpress.XtraBars.BarButtonItem
        Me.cbAllStatus = New DevExpress.XtraBars.BarEditItem
        Me.lbAllStatus = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.btSelectAll = New DevExpress.XtraBars.BarButtonItem
        Me.btSave = New DevExpress.XtraBars.BarButtonItem
        Me.btCancel = New DevExpress.XtraBars.BarButtonItem
        Me.BarSubItem4 = New DevExpress.XtraBars.BarSubItem
        Me.btPrint = New DevExpress.XtraBars.BarButtonItem
        Me.btPrintEdits = New DevExpress.XtraBars.BarButtonItem
        Me.mnuValidate = New DevExpress.XtraBars.BarSubItem
        Me.btValidateAllReceivers = New DevExpress.XtraBars.BarButtonItem
        Me.listVReceivers = New DevExpress.XtraBars.BarListItem
        Me.mnuSend = New DevExpress.XtraBars.BarSubItem
        Me.mnuSendClaims = New DevExpress.XtraBars.BarSubItem
        Me.btSendAllClaims = New DevExpress.XtraBars.BarButtonItem
        Me.listReceivers = New DevExpress.XtraBars.BarListItem
        Me.mnuStatusRequests = New DevExpress.XtraBars.BarSubItem
        Me.btSendAllStatus = New DevExpress.XtraBars.BarButtonItem
        Me.listStatusReceivers = New DevExpress.XtraBars.BarListItem
        Me.mnuEligibility = New DevExpress.XtraBars.BarSubItem
        Me.btSendAllEligibility = New DevExpress.XtraBars.BarButtonItem
        Me.listEligibilityReceivers = New DevExpress.XtraBars.BarListItem
        Me.btAddRemove = New DevExpress.XtraBars.BarButtonItem
        Me.tbFilter = New DevExpress.XtraBars.BarStaticItem
        Me.btClose = New DevExpress.XtraBars.BarButtonItem
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl
        Me.ckExcludeDone = New DevExpress.XtraBars.BarCheckItem
        Me.ckPrimaryNotDone = New DevExpress.XtraBars.BarCheckItem
        Me.ckSecondaryNotDone = New DevExpress.XtraBars.BarCheckItem
        Me.lbReceiver = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        CType(Me.ServicesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbServiceEditStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClaimsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HistorysView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbHistoryActivityType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HistoryActivityTypeBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.leHistRef, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.leReference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckSend, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbEditStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbProviderList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProviderPickListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbFacilityList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FacilityPickListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbClaimStatusList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClaimStatusPickListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbBillingMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BillingMethodPickListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbReceiverList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReceiverPickListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbGeneralText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbPoSList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PoSPickListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbBillingMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageCollection2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbPriStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbSecStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbAllStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lbReceiver, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ServicesView
        '
        Me.ServicesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEditStatus1, Me.colDateFrom, Me.colDateTo, Me.colProcedureCode, Me.colModifier1, Me.colModifier2, Me.colModifier3, Me.colModifier4, Me.colUnits, Me.colAmount, Me.colDiagnosis1, Me.colDiagnosis2, Me.colDiagnosis3, Me.colDiagnosis4, Me.colAttendingProvider, Me.colPlaceOfService1, Me.colNDCCode, Me.colProcedureDescription, Me.colEntryNumber, Me.colInsurance1AmountPaid, Me.colInsurance2AmountPaid, Me.colInsurance3AmountPaid, Me.colAdjustmentAmount, Me.colGuarantorAmountPaid, Me.colBalance, Me.colBilledToInsured1, Me.colBilledToInsured2, Me.colBilledToInsured3, Me.colIsEdited1, Me.colEditsPassed1, Me.colDiagnosis5, Me.colDiagnosis6, Me.colDiagnosis7, Me.colDiagnosis8, Me.colDiagnosis9, Me.colDiagnosis10, Me.colDiagnosis11, Me.colDiagnosis12, Me.colAcceptAssignment1, Me.colAcceptAssignment2, Me.colAcceptAssignment3, Me.colGuarantorPaid, Me.colInsurance1Paid, Me.colInsurance2Paid, Me.colInsurance3Paid, Me.colGuarantorResponsible, Me.colInsurance1Responsible, Me.colInsurance2Responsible, Me.colInsurance3Responsible, Me.colAttorneyPaid, Me.colPrincipal_Procedure, Me.colAttorneyResponsible, Me.colCopayment_Required, Me.colCopayment_Paid, Me.colPrimary_UB_Not_Covered, Me.colSecondary_UB_Not_Covered, Me.colTertiary_UB_Not_Covered, Me.colDateofFirstStatement, Me.colDateofSecondStatement, Me.colDateofLastStatement, Me.colVisitNumber, Me.colVisitTotalinSeries, Me.colMinutes, Me.colAttorneyAmountPaid, Me.colAllowedAmount, Me.colUnappliedAmount, Me.colCopayment_Expected_Amount, Me.colCopayment_Amount_Paid, Me.colNDCUnitPrice, Me.colNDCUnitCount, Me.colPurchSvcAmt, Me.colDepositID, Me.colStatementNumber, Me.colQuantity, Me.colDocumentNumber, Me.colDescription, Me.colInsuranceCategory, Me.colTypeofService, Me.colVisitSeriesID, Me.colDocumentationType, Me.colDocumentation, Me.colDiagnosis1Description, Me.colDiagnosis2Description, Me.colDiagnosis3Description, Me.colDiagnosis4Description, Me.colDiagnosis_5_Description, Me.colDiagnosis_6_Description, Me.colDiagnosis_7_Description, Me.colDiagnosis_8_Description, Me.colDiagnosis_9_Description, Me.colDiagnosis_10_Description, Me.colDiagnosis_11_Description, Me.colDiagnosis_12_Description, Me.colDiagnosis_Code5, Me.colDiagnosis_Code6, Me.colDiagnosis_Code7, Me.colDiagnosis_Code8, Me.colDiagnosis_Code9, Me.colDiagnosis_Code10, Me.colDiagnosis_Code11, Me.colDiagnosis_Code12, Me.colDiagnosis_Code1_POA, Me.colDiagnosis_Code2_POA, Me.colDiagnosis_Code3_POA, Me.colDiagnosis_Code4_POA, Me.colDiagnosis_Code5_POA, Me.colDiagnosis_Code6_POA, Me.colDiagnosis_Code7_POA, Me.colDiagnosis_Code8_POA, Me.colDiagnosis_Code9_POA, Me.colDiagnosis_Code10_POA, Me.colDiagnosis_Code11_POA, Me.colDiagnosis_Code12_POA, Me.colNDCUnitMeasurement, Me.colNDCPrescriptionNumber, Me.colNDCRefIDQualifier, Me.colClaimRejectionCode, Me.colCopay_Status_Code, Me.colQuantity_Qualifier, Me.colPrimary_RunID, Me.colSecondary_RunID, Me.colTertiary_RunID, Me.colUB04_Box49, Me.colImmunizationBatchNumber})
        Me.ServicesView.GridControl = Me.GridControl1
        Me.ServicesView.Name = "ServicesView"
        Me.ServicesView.OptionsCustomization.AllowGroup = False
        Me.ServicesView.OptionsFilter.UseNewCustomFilterDialog = True
        Me.ServicesView.OptionsLayout.StoreAllOptions = True
        Me.ServicesView.OptionsView.ColumnAutoWidth = False
        Me.ServicesView.OptionsView.ShowFooter = True
        Me.ServicesView.OptionsView.ShowGroupPanel = False
        Me.ServicesView.ViewCaption = "Services for Claim"
        '
        'colEditStatus1
        '
        Me.colEditStatus1.Caption = "Items Edited"
        Me.colEditStatus1.ColumnEdit = Me.cbServiceEditStatus
        Me.colEditStatus1.FieldName = "EditStatus"
        Me.colEditStatus1.Name = "colEditStatus1"
        Me.colEditStatus1.OptionsColumn.ReadOnly = True
        Me.colEditStatus1.ToolTip = "Is the Service ready for review of all the services and the mileage"
        Me.colEditStatus1.Visible = True
        Me.colEditStatus1.VisibleIndex = 0
        Me.colEditStatus1.Width = 105
        '
        'cbServiceEditStatus
        '
        Me.cbServiceEditStatus.AutoHeight = False
        Me.cbServiceEditStatus.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbServiceEditStatus.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Not Done", "N", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("In Progress", "I", 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("None", "0", 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Edited", "Y", 3), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("Do Not Touch", "S", 4)})
        Me.cbServiceEditStatus.Name = "cbServiceEditStatus"
        Me.cbServiceEditStatus.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.SingleClick
        Me.cbServiceEditStatus.SmallImages = Me.ImageCollection1
        '
        'ImageCollection1
        '
        Me.ImageCollection1.ImageStream = CType(resources.GetObject("ImageCollection1.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        '
        'colDateFrom
        '
        Me.colDateFrom.Caption = "Date From"
        Me.colDateFrom.DisplayFormat.FormatString = "d"
        Me.colDateFrom.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDateFrom.FieldName = "DateFrom"
        Me.colDateFrom.Name = "colDateFrom"
        Me.colDateFrom.OptionsColumn.ReadOnly = True
        Me.colDateFrom.ToolTip = "Date Service Provided From"
        Me.colDateFrom.Visible = True
        Me.colDateFrom.VisibleIndex = 1
        Me.colDateFrom.Width = 72
        '
        'colDateTo
        '
        Me.colDateTo.Caption = "Date To"
        Me.colDateTo.DisplayFormat.FormatString = "d"
        Me.colDateTo.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDateTo.FieldName = "DateTo"
        Me.colDateTo.Name = "colDateTo"
        Me.colDateTo.OptionsColumn.ReadOnly = True
        Me.colDateTo.ToolTip = "Date Service Provided To"
        Me.colDateTo.Visible = True
        Me.colDateTo.VisibleIndex = 2
        Me.colDateTo.Width = 60
        '
        'colProcedureCode
        '
        Me.colProcedureCode.Caption = "CPT Code"
        Me.colProcedureCode.FieldName = "ProcedureCode"
        Me.colProcedureCode.Name = "colProcedureCode"
        Me.colProcedureCode.OptionsColumn.ReadOnly = True
        Me.colProcedureCode.ToolTip = "The CPT code for Service Provided"
        Me.colProcedureCode.Visible = True
        Me.colProcedureCode.VisibleIndex = 3
        Me.colProcedureCode.Width = 71
        '
        'colModifier1
        '
        Me.colModifier1.Caption = "Mod 1"
        Me.colModifier1.FieldName = "Modifier1"
        Me.colModifier1.Name = "colModifier1"
        Me.colModifier1.OptionsColumn.ReadOnly = True
        Me.colModifier1.ToolTip = "Modifier Code 1 for the Service Procedure"
        Me.colModifier1.Visible = True
        Me.colModifier1.VisibleIndex = 4
        Me.colModifier1.Width = 36
        '
        'colModifier2
        '
        Me.colModifier2.Caption = "Mod 2"
        Me.colModifier2.FieldName = "Modifier2"
        Me.colModifier2.Name = "colModifier2"
        Me.colModifier2.OptionsColumn.ReadOnly = True
        Me.colModifier2.ToolTip = "Modifier Code 2 for the Service Procedure"
        Me.colModifier2.Visible = True
        Me.colModifier2.VisibleIndex = 5
        Me.colModifier2.Width = 36
        '
        'colModifier3
        '
        Me.colModifier3.Caption = "Mod 3"
        Me.colModifier3.FieldName = "Modifier3"
        Me.colModifier3.Name = "colModifier3"
        Me.colModifier3.OptionsColumn.ReadOnly = True
        Me.colModifier3.ToolTip = "Modifier Code 3 for the Service Procedure"
        Me.colModifier3.Visible = True
        Me.colModifier3.VisibleIndex = 6
        Me.colModifier3.Width = 36
        '
        'colModifier4
        '
        Me.colModifier4.Caption = "Mod 4"
        Me.colModifier4.FieldName = "Modifier4"
        Me.colModifier4.Name = "colModifier4"
        Me.colModifier4.OptionsColumn.ReadOnly = True
        Me.colModifier4.ToolTip = "Modifier Code 4 for the Service Procedure"
        Me.colModifier4.Visible = True
        Me.colModifier4.VisibleIndex = 7
        Me.colModifier4.Width = 36
        '
        'colUnits
        '
        Me.colUnits.Caption = "Units"
        Me.colUnits.DisplayFormat.FormatString = "n0"
        Me.colUnits.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colUnits.FieldName = "Units"
        Me.colUnits.Name = "colUnits"
        Me.colUnits.OptionsColumn.ReadOnly = True
        Me.colUnits.ToolTip = "The number of units this service applies to"
        Me.colUnits.Visible = True
        Me.colUnits.VisibleIndex = 8
        Me.colUnits.Width = 46
        '
        'colAmount
        '
        Me.colAmount.Caption = "Billed Amt"
        Me.colAmount.DisplayFormat.FormatString = "c"
        Me.colAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colAmount.FieldName = "Amount"
        Me.colAmount.Name = "colAmount"
        Me.colAmount.OptionsColumn.ReadOnly = True
        Me.colAmount.SummaryItem.DisplayFormat = "{0:c}"
        Me.colAmount.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        Me.colAmount.ToolTip = "The amount billed for this service procedure"
        Me.colAmount.Visible = True
        Me.colAmount.VisibleIndex = 9
        Me.colAmount.Width = 59
        '
        'colDiagnosis1
        '
        Me.colDiagnosis1.Caption = "Dx1"
        Me.colDiagnosis1.FieldName = "Diagnosis1"
        Me.colDiagnosis1.Name = "colDiagnosis1"
        Me.colDiagnosis1.OptionsColumn.ReadOnly = True
        Me.colDiagnosis1.ToolTip = "The first diagnosis code listed for this service procedure"
        Me.colDiagnosis1.Visible = True
        Me.colDiagnosis1.VisibleIndex = 10
        Me.colDiagnosis1.Width = 35
        '
        'colDiagnosis2
        '
        Me.colDiagnosis2.Caption = "Dx2"
        Me.colDiagnosis2.FieldName = "Diagnosis2"
        Me.colDiagnosis2.Name = "colDiagnosis2"
        Me.colDiagnosis2.OptionsColumn.ReadOnly = True
        Me.colDiagnosis2.ToolTip = "The second diagnosis code listed for this service procedure"
        Me.colDiagnosis2.Visible = True
        Me.colDiagnosis2.VisibleIndex = 11
        Me.colDiagnosis2.Width = 35
        '
        'colDiagnosis3
        '
        Me.colDiagnosis3.Caption = "Dx3"
        Me.colDiagnosis3.FieldName = "Diagnosis3"
        Me.colDiagnosis3.Name = "colDiagnosis3"
        Me.colDiagnosis3.OptionsColumn.ReadOnly = True
        Me.colDiagnosis3.ToolTip = "The third diagnosis code listed for this service procedure"
        Me.colDiagnosis3.Visible = True
        Me.colDiagnosis3.VisibleIndex = 12
        Me.colDiagnosis3.Width = 35
        '
        'colDiagnosis4
        '
        Me.colDiagnosis4.Caption = "Dx4"
        Me.colDiagnosis4.FieldName = "Diagnosis4"
        Me.colDiagnosis4.Name = "colDiagnosis4"
        Me.colDiagnosis4.OptionsColumn.ReadOnly = True
        Me.colDiagnosis4.ToolTip = "The fourth diagnosis code listed for this service procedure"
        Me.colDiagnosis4.Visible = True
        Me.colDiagnosis4.VisibleIndex = 13
        Me.colDiagnosis4.Width = 35
        '
        'colAttendingProvider
        '
        Me.colAttendingProvider.Caption = "Audiologist"
        Me.colAttendingProvider.FieldName = "AttendingProviderID"
        Me.colAttendingProvider.Name = "colAttendingProvider"
        Me.colAttendingProvider.OptionsColumn.ReadOnly = True
        Me.colAttendingProvider.ToolTip = "The third diagnosis code listed for this service procedure"
        Me.colAttendingProvider.Visible = True
        Me.colAttendingProvider.VisibleIndex = 14
        Me.colAttendingProvider.Width = 44
        '
        'colPlaceOfService1
        '
        Me.colPlaceOfService1.Caption = "POS"
        Me.colPlaceOfService1.FieldName = "PlaceOfService"
        Me.colPlaceOfService1.Name = "colPlaceOfService1"
        Me.colPlaceOfService1.OptionsColumn.ReadOnly = True
        Me.colPlaceOfService1.ToolTip = "Place of Service for the Billed Service Procedure"
        Me.colPlaceOfService1.Visible = True
        Me.colPlaceOfService1.VisibleIndex = 15
        Me.colPlaceOfService1.Width = 40
        '
        'colNDCCode
        '
        Me.colNDCCode.Caption = "NDC Code"
        Me.colNDCCode.FieldName = "NDCCode"
        Me.colNDCCode.Name = "colNDCCode"
        Me.colNDCCode.OptionsColumn.ReadOnly = True
        Me.colNDCCode.ToolTip = "The National Drug Code used for billing medication"
        Me.colNDCCode.Visible = True
        Me.colNDCCode.VisibleIndex = 16
        Me.colNDCCode.Width = 93
        '
        'colProcedureDescription
        '
        Me.colProcedureDescription.Caption = "CPT Description"
        Me.colProcedureDescription.FieldName = "ProcedureDescription"
        Me.colProcedureDescription.Name = "colProcedureDescription"
        Me.colProcedureDescription.OptionsColumn.ReadOnly = True
        Me.colProcedureDescription.ToolTip = "The long description of the procedure code"
        Me.colProcedureDescription.Visible = True
        Me.colProcedureDescription.VisibleIndex = 17
        Me.colProcedureDescription.Width = 170
        '
        'colEntryNumber
        '
        Me.colEntryNumber.Caption = "Seq #"
        Me.colEntryNumber.FieldName = "EntryNumber"
        Me.colEntryNumber.Name = "colEntryNumber"
        Me.colEntryNumber.OptionsColumn.ReadOnly = True
        Me.colEntryNumber.ToolTip = "The entry number on the original claim form"
        Me.colEntryNumber.Visible = True
        Me.colEntryNumber.VisibleIndex = 18
        Me.colEntryNumber.Width = 59
        '
        'colInsurance1AmountPaid
        '
        Me.colInsurance1AmountPaid.Caption = "Pri Amt Pd"
        Me.colInsurance1AmountPaid.DisplayFormat.FormatString = "c"
        Me.colInsurance1AmountPaid.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colInsurance1AmountPaid.FieldName = "Insurance1AmountPaid"
        Me.colInsurance1AmountPaid.Name = "colInsurance1AmountPaid"
        Me.colInsurance1AmountPaid.OptionsColumn.ReadOnly = True
        Me.colInsurance1AmountPaid.SummaryItem.DisplayFormat = "{0:c}"
        Me.colInsurance1AmountPaid.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        Me.colInsurance1AmountPaid.ToolTip = "This amount paid by the primary insurance carrier for this service procedure"
        Me.colInsurance1AmountPaid.Width = 83
        '
        'colInsurance2AmountPaid
        '
        Me.colInsurance2AmountPaid.Caption = "2nd Amt Pd"
        Me.colInsurance2AmountPaid.DisplayFormat.FormatString = "c"
        Me.colInsurance2AmountPaid.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colInsurance2AmountPaid.FieldName = "Insurance2AmountPaid"
        Me.colInsurance2AmountPaid.Name = "colInsurance2AmountPaid"
        Me.colInsurance2AmountPaid.OptionsColumn.ReadOnly = True
        Me.colInsurance2AmountPaid.SummaryItem.DisplayFormat = "{0:c}"
        Me.colInsurance2AmountPaid.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        Me.colInsurance2AmountPaid.ToolTip = "This amount paid by the secondary insurance carrier for this service procedure"
        Me.colInsurance2AmountPaid.Width = 83
        '
        'colInsurance3AmountPaid
        '
        Me.colInsurance3AmountPaid.Caption = "Ter Amt Pd"
        Me.colInsurance3AmountPaid.FieldName = "Insurance3AmountPaid"
        Me.colInsurance3AmountPaid.Name = "colInsurance3AmountPaid"
        Me.colInsurance3AmountPaid.OptionsColumn.ReadOnly = True
        Me.colInsurance3AmountPaid.SummaryItem.DisplayFormat = "{0:c}"
        Me.colInsurance3AmountPaid.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        Me.colInsurance3AmountPaid.ToolTip = "The amount paid by the tertiary insurance carrier for this service procedure"
        Me.colInsurance3AmountPaid.Width = 83
        '
        'colAdjustmentAmount
        '
        Me.colAdjustmentAmount.Caption = "Adjst Amt"
        Me.colAdjustmentAmount.DisplayFormat.FormatString = "c"
        Me.colAdjustmentAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colAdjustmentAmount.FieldName = "AdjustmentAmount"
        Me.colAdjustmentAmount.Name = "colAdjustmentAmount"
        Me.colAdjustmentAmount.OptionsColumn.ReadOnly = True
        Me.colAdjustmentAmount.SummaryItem.DisplayFormat = "{0:c}"
        Me.colAdjustmentAmount.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        Me.colAdjustmentAmount.ToolTip = "Insurance Carrier contractual adjustment"
        Me.colAdjustmentAmount.Width = 60
        '
        'colGuarantorAmountPaid
        '
        Me.colGuarantorAmountPaid.Caption = "Guar Amt Pd"
        Me.colGuarantorAmountPaid.DisplayFormat.FormatString = "c"
        Me.colGuarantorAmountPaid.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colGuarantorAmountPaid.FieldName = "GuarantorAmountPaid"
        Me.colGuarantorAmountPaid.Name = "colGuarantorAmountPaid"
        Me.colGuarantorAmountPaid.OptionsColumn.ReadOnly = True
        Me.colGuarantorAmountPaid.SummaryItem.DisplayFormat = "{0:c}"
        Me.colGuarantorAmountPaid.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        Me.colGuarantorAmountPaid.ToolTip = "This amount was paid by the Guarantor for this service procedure"
        Me.colGuarantorAmountPaid.Width = 83
        '
        'colBalance
        '
        Me.colBalance.Caption = "Balance"
        Me.colBalance.DisplayFormat.FormatString = "c"
        Me.colBalance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colBalance.FieldName = "Balance"
        Me.colBalance.Name = "colBalance"
        Me.colBalance.OptionsColumn.ReadOnly = True
        Me.colBalance.SummaryItem.DisplayFormat = "{0:c}"
        Me.colBalance.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        Me.colBalance.ToolTip = "This amount shows the difference on billed amount that has not been paid"
        Me.colBalance.Width = 59
        '
        'colBilledToInsured1
        '
        Me.colBilledToInsured1.Caption = "Billed to Insured"
        Me.colBilledToInsured1.FieldName = "BilledtoInsurance1"
        Me.colBilledToInsured1.Name = "colBilledToInsured1"
        Me.colBilledToInsured1.OptionsColumn.ReadOnly = True
        Me.colBilledToInsured1.ToolTip = "Date this service procedure was billed to the Insurance"
        Me.colBilledToInsured1.Width = 73
        '
        'colBilledToInsured2
        '
        Me.colBilledToInsured2.Caption = "2nd Billed to Insured"
        Me.colBilledToInsured2.FieldName = "BilledtoInsurance2"
        Me.colBilledToInsured2.Name = "colBilledToInsured2"
        Me.colBilledToInsured2.OptionsColumn.ReadOnly = True
        Me.colBilledToInsured2.ToolTip = "Date this service procedure was billed to the second Insurance"
        Me.colBilledToInsured2.Width = 73
        '
        'colBilledToInsured3
        '
        Me.colBilledToInsured3.Caption = "Ter Billed to Insured"
        Me.colBilledToInsured3.FieldName = "BilledtoInsurance3"
        Me.colBilledToInsured3.Name = "colBilledToInsured3"
        Me.colBilledToInsured3.OptionsColumn.ReadOnly = True
        Me.colBilledToInsured3.ToolTip = "Date this service procedure was billed to the tertiary Insurance"
        Me.colBilledToInsured3.Width = 73
        '
        'colIsEdited1
        '
        Me.colIsEdited1.Caption = "Edited"
        Me.colIsEdited1.FieldName = "IsEdited"
        Me.colIsEdited1.Name = "colIsEdited1"
        Me.colIsEdited1.ToolTip = "Scheduled Maintenance for this account."
        Me.colIsEdited1.Width = 57
        '
        'colEditsPassed1
        '
        Me.colEditsPassed1.Caption = "Edits Checked"
        Me.colEditsPassed1.FieldName = "EditsPassed"
        Me.colEditsPassed1.Name = "colEditsPassed1"
        Me.colEditsPassed1.ToolTip = "Edits have been checked and passed for this service procedure."
        Me.colEditsPassed1.Width = 61
        '
        'colDiagnosis5
        '
        Me.colDiagnosis5.Caption = "Dx5"
        Me.colDiagnosis5.FieldName = "Diagnosis5"
        Me.colDiagnosis5.Name = "colDiagnosis5"
        Me.colDiagnosis5.OptionsColumn.ReadOnly = True
        Me.colDiagnosis5.ToolTip = "The first diagnosis code listed for this service procedure"
        Me.colDiagnosis5.Width = 35
        '
        'colDiagnosis6
        '
        Me.colDiagnosis6.Caption = "Dx6"
        Me.colDiagnosis6.FieldName = "Diagnosis6"
        Me.colDiagnosis6.Name = "colDiagnosis6"
        Me.colDiagnosis6.OptionsColumn.ReadOnly = True
        Me.colDiagnosis6.ToolTip = "The fifth diagnosis code listed for this service procedure"
        Me.colDiagnosis6.Width = 35
        '
        'colDiagnosis7
        '
        Me.colDiagnosis7.Caption = "Dx7"
        Me.colDiagnosis7.FieldName = "Diagnosis7"
        Me.colDiagnosis7.Name = "colDiagnosis7"
        Me.colDiagnosis7.OptionsColumn.ReadOnly = True
        Me.colDiagnosis7.ToolTip = "The fifth diagnosis code listed for this service procedure"
        Me.colDiagnosis7.Width = 35
        '
        'colDiagnosis8
        '
        Me.colDiagnosis8.Caption = "Dx8"
        Me.colDiagnosis8.FieldName = "Diagnosis8"
        Me.colDiagnosis8.Name = "colDiagnosis8"
        Me.colDiagnosis8.OptionsColumn.ReadOnly = True
        Me.colDiagnosis8.ToolTip = "The fifth diagnosis code listed for this service procedure"
        Me.colDiagnosis8.Width = 35
        '
        Call Me.InitializeComponentPart2()
        Call Me.InitializeComponentPart3()
        Call Me.InitializeComponentPart4()
    End Sub

End Class
