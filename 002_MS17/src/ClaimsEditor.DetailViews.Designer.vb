Partial Public Class ClaimsEditor
    Inherits CMLibrary.WinPart

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim GridLevelNode1 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode
        Dim GridLevelNode2 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode
        Dim GridLevelNode3 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode
        '
        'colDiagnosis9
        '
        Me.colDiagnosis9.Caption = "Diag 9"
        Me.colDiagnosis9.FieldName = "Diagnosis9"
        Me.colDiagnosis9.Name = "colDiagnosis9"
        Me.colDiagnosis9.OptionsColumn.ReadOnly = True
        Me.colDiagnosis9.ToolTip = "Diagnosis Code 9"
        Me.colDiagnosis9.Width = 35
        '
        'colDiagnosis10
        '
        Me.colDiagnosis10.Caption = "Diag 10"
        Me.colDiagnosis10.FieldName = "Diagnosis10"
        Me.colDiagnosis10.Name = "colDiagnosis10"
        Me.colDiagnosis10.OptionsColumn.ReadOnly = True
        Me.colDiagnosis10.ToolTip = "Diagnosis Code 10"
        Me.colDiagnosis10.Width = 41
        '
        'colDiagnosis11
        '
        Me.colDiagnosis11.Caption = "Diag 11"
        Me.colDiagnosis11.FieldName = "Diagnosis11"
        Me.colDiagnosis11.Name = "colDiagnosis11"
        Me.colDiagnosis11.OptionsColumn.ReadOnly = True
        Me.colDiagnosis11.ToolTip = "Diagnosis Code 11"
        Me.colDiagnosis11.Width = 41
        '
        'colDiagnosis12
        '
        Me.colDiagnosis12.Caption = "Diag 12"
        Me.colDiagnosis12.FieldName = "Diagnosis12"
        Me.colDiagnosis12.Name = "colDiagnosis12"
        Me.colDiagnosis12.OptionsColumn.ReadOnly = True
        Me.colDiagnosis12.ToolTip = "Diagnosis Code 12"
        Me.colDiagnosis12.Width = 41
        '
        'colAcceptAssignment1
        '
        Me.colAcceptAssignment1.Caption = "Accept Assignment 1"
        Me.colAcceptAssignment1.FieldName = "Indicator"
        Me.colAcceptAssignment1.Name = "colAcceptAssignment1"
        Me.colAcceptAssignment1.OptionsColumn.ReadOnly = True
        Me.colAcceptAssignment1.ToolTip = "Accept Assignment 1"
        Me.colAcceptAssignment1.Width = 87
        '
        'colAcceptAssignment2
        '
        Me.colAcceptAssignment2.Caption = "Accept Assignment 2"
        Me.colAcceptAssignment2.FieldName = "Indicator2"
        Me.colAcceptAssignment2.Name = "colAcceptAssignment2"
        Me.colAcceptAssignment2.OptionsColumn.ReadOnly = True
        Me.colAcceptAssignment2.ToolTip = "Accept Assignment 2"
        Me.colAcceptAssignment2.Width = 87
        '
        'colAcceptAssignment3
        '
        Me.colAcceptAssignment3.Caption = "Accept Assignment 3"
        Me.colAcceptAssignment3.FieldName = "Indicator3"
        Me.colAcceptAssignment3.Name = "colAcceptAssignment3"
        Me.colAcceptAssignment3.OptionsColumn.ReadOnly = True
        Me.colAcceptAssignment3.ToolTip = "Accept Assignment 3"
        Me.colAcceptAssignment3.Width = 87
        '
        'colGuarantorPaid
        '
        Me.colGuarantorPaid.Caption = "Guarantor Paid"
        Me.colGuarantorPaid.FieldName = "PaidIndicatorGuarantor"
        Me.colGuarantorPaid.Name = "colGuarantorPaid"
        Me.colGuarantorPaid.OptionsColumn.ReadOnly = True
        Me.colGuarantorPaid.ToolTip = "Guarantor Paid"
        Me.colGuarantorPaid.Width = 86
        '
        'colInsurance1Paid
        '
        Me.colInsurance1Paid.Caption = "Ins1 Paid"
        Me.colInsurance1Paid.FieldName = "PaidIndicatorInsurer1"
        Me.colInsurance1Paid.Name = "colInsurance1Paid"
        Me.colInsurance1Paid.OptionsColumn.ReadOnly = True
        Me.colInsurance1Paid.ToolTip = "Insurance 1 Paid"
        Me.colInsurance1Paid.Width = 61
        '
        'colInsurance2Paid
        '
        Me.colInsurance2Paid.Caption = "Ins2 Paid"
        Me.colInsurance2Paid.FieldName = "PaidIndicatorInsurer2"
        Me.colInsurance2Paid.Name = "colInsurance2Paid"
        Me.colInsurance2Paid.OptionsColumn.ReadOnly = True
        Me.colInsurance2Paid.ToolTip = "Insurance 2 Paid"
        Me.colInsurance2Paid.Width = 61
        '
        'colInsurance3Paid
        '
        Me.colInsurance3Paid.Caption = "Ins3 Paid"
        Me.colInsurance3Paid.FieldName = "PaidIndicatorInsurer3"
        Me.colInsurance3Paid.Name = "colInsurance3Paid"
        Me.colInsurance3Paid.OptionsColumn.ReadOnly = True
        Me.colInsurance3Paid.ToolTip = "Insurance 3 Paid"
        Me.colInsurance3Paid.Width = 61
        '
        'colGuarantorResponsible
        '
        Me.colGuarantorResponsible.Caption = "Guarantor Responsible"
        Me.colGuarantorResponsible.FieldName = "ResponsibleIndicatorGuarantor"
        Me.colGuarantorResponsible.Name = "colGuarantorResponsible"
        Me.colGuarantorResponsible.OptionsColumn.ReadOnly = True
        Me.colGuarantorResponsible.ToolTip = "Guarantor Responsible"
        Me.colGuarantorResponsible.Width = 98
        '
        'colInsurance1Responsible
        '
        Me.colInsurance1Responsible.Caption = "Ins1 Responsible"
        Me.colInsurance1Responsible.FieldName = "ResponsibleIndicatorInsurer1"
        Me.colInsurance1Responsible.Name = "colInsurance1Responsible"
        Me.colInsurance1Responsible.OptionsColumn.ReadOnly = True
        Me.colInsurance1Responsible.ToolTip = "Insurance 1 Responsible"
        Me.colInsurance1Responsible.Width = 73
        '
        'colInsurance2Responsible
        '
        Me.colInsurance2Responsible.Caption = "Ins2 Responsible"
        Me.colInsurance2Responsible.FieldName = "ResponsibleIndicatorInsurer2"
        Me.colInsurance2Responsible.Name = "colInsurance2Responsible"
        Me.colInsurance2Responsible.OptionsColumn.ReadOnly = True
        Me.colInsurance2Responsible.ToolTip = "Insurance 2 Responsible"
        Me.colInsurance2Responsible.Width = 73
        '
        'colInsurance3Responsible
        '
        Me.colInsurance3Responsible.Caption = "Ins3 Responsible"
        Me.colInsurance3Responsible.FieldName = "ResponsibleIndicatorInsurer3"
        Me.colInsurance3Responsible.Name = "colInsurance3Responsible"
        Me.colInsurance3Responsible.OptionsColumn.ReadOnly = True
        Me.colInsurance3Responsible.ToolTip = "Insurance 3 Responsible"
        Me.colInsurance3Responsible.Width = 73
        '
        'colAttorneyPaid
        '
        Me.colAttorneyPaid.Caption = "Attorney Paid"
        Me.colAttorneyPaid.FieldName = "AttorneyPaid"
        Me.colAttorneyPaid.Name = "colAttorneyPaid"
        Me.colAttorneyPaid.OptionsColumn.ReadOnly = True
        Me.colAttorneyPaid.ToolTip = "Attorney Settlement, Paid"
        Me.colAttorneyPaid.Width = 80
        '
        'colPrincipal_Procedure
        '
        Me.colPrincipal_Procedure.Caption = "Principal Procedure"
        Me.colPrincipal_Procedure.FieldName = "Principal_Procedure"
        Me.colPrincipal_Procedure.Name = "colPrincipal_Procedure"
        Me.colPrincipal_Procedure.OptionsColumn.ReadOnly = True
        Me.colPrincipal_Procedure.ToolTip = "Principal Procedure"
        Me.colPrincipal_Procedure.Width = 116
        '
        'colAttorneyResponsible
        '
        Me.colAttorneyResponsible.Caption = "Attorney Responsible"
        Me.colAttorneyResponsible.FieldName = "AttorneyResponsible"
        Me.colAttorneyResponsible.Name = "colAttorneyResponsible"
        Me.colAttorneyResponsible.OptionsColumn.ReadOnly = True
        Me.colAttorneyResponsible.ToolTip = "Attorney Responsible"
        Me.colAttorneyResponsible.Width = 92
        '
        'colCopayment_Required
        '
        Me.colCopayment_Required.Caption = "Copayment Required"
        Me.colCopayment_Required.FieldName = "CopaymentRequired"
        Me.colCopayment_Required.Name = "colCopayment_Required"
        Me.colCopayment_Required.OptionsColumn.ReadOnly = True
        Me.colCopayment_Required.Width = 126
        '
        'colCopayment_Paid
        '
        Me.colCopayment_Paid.Caption = "Copayment Paid"
        Me.colCopayment_Paid.FieldName = "CopaymentPaid"
        Me.colCopayment_Paid.Name = "colCopayment_Paid"
        Me.colCopayment_Paid.OptionsColumn.ReadOnly = True
        Me.colCopayment_Paid.Width = 68
        '
        'colPrimary_UB_Not_Covered
        '
        Me.colPrimary_UB_Not_Covered.Caption = "Primary UB Not Covered"
        Me.colPrimary_UB_Not_Covered.FieldName = "PrimaryUBNotCovered"
        Me.colPrimary_UB_Not_Covered.Name = "colPrimary_UB_Not_Covered"
        Me.colPrimary_UB_Not_Covered.OptionsColumn.ReadOnly = True
        Me.colPrimary_UB_Not_Covered.Width = 147
        '
        'colSecondary_UB_Not_Covered
        '
        Me.colSecondary_UB_Not_Covered.Caption = "Secondary UB Not Covered"
        Me.colSecondary_UB_Not_Covered.FieldName = "SecondaryUBNotCovered"
        Me.colSecondary_UB_Not_Covered.Name = "colSecondary_UB_Not_Covered"
        Me.colSecondary_UB_Not_Covered.OptionsColumn.ReadOnly = True
        Me.colSecondary_UB_Not_Covered.Width = 162
        '
        'colTertiary_UB_Not_Covered
        '
        Me.colTertiary_UB_Not_Covered.Caption = "Tertiary UB Not Covered"
        Me.colTertiary_UB_Not_Covered.FieldName = "TertiaryUBNotCovered"
        Me.colTertiary_UB_Not_Covered.Name = "colTertiary_UB_Not_Covered"
        Me.colTertiary_UB_Not_Covered.OptionsColumn.ReadOnly = True
        Me.colTertiary_UB_Not_Covered.Width = 149
        '
        'colDateofFirstStatement
        '
        Me.colDateofFirstStatement.Caption = "Date of First Statement"
        Me.colDateofFirstStatement.FieldName = "DateofFirstStatement"
        Me.colDateofFirstStatement.Name = "colDateofFirstStatement"
        Me.colDateofFirstStatement.OptionsColumn.ReadOnly = True
        Me.colDateofFirstStatement.Width = 101
        '
        'colDateofSecondStatement
        '
        Me.colDateofSecondStatement.Caption = "Date of Second Statement"
        Me.colDateofSecondStatement.FieldName = "DateofSecondStatement"
        Me.colDateofSecondStatement.Name = "colDateofSecondStatement"
        Me.colDateofSecondStatement.OptionsColumn.ReadOnly = True
        Me.colDateofSecondStatement.Width = 104
        '
        'colDateofLastStatement
        '
        Me.colDateofLastStatement.Caption = "Date of Last Statement"
        Me.colDateofLastStatement.FieldName = "DateofLastStatement"
        Me.colDateofLastStatement.Name = "colDateofLastStatement"
        Me.colDateofLastStatement.OptionsColumn.ReadOnly = True
        Me.colDateofLastStatement.Width = 106
        '
        'colVisitNumber
        '
        Me.colVisitNumber.Caption = "Visit Number"
        Me.colVisitNumber.FieldName = "VisitNumber"
        Me.colVisitNumber.Name = "colVisitNumber"
        Me.colVisitNumber.OptionsColumn.ReadOnly = True
        Me.colVisitNumber.Width = 52
        '
        'colVisitTotalinSeries
        '
        Me.colVisitTotalinSeries.Caption = "Total # Visits in Series"
        Me.colVisitTotalinSeries.FieldName = "VisitTotalinSeries"
        Me.colVisitTotalinSeries.Name = "colVisitTotalinSeries"
        Me.colVisitTotalinSeries.OptionsColumn.ReadOnly = True
        Me.colVisitTotalinSeries.Width = 102
        '
        'colMinutes
        '
        Me.colMinutes.Caption = "Tot Minutes"
        Me.colMinutes.FieldName = "Minutes"
        Me.colMinutes.Name = "colMinutes"
        Me.colMinutes.OptionsColumn.ReadOnly = True
        Me.colMinutes.Width = 59
        '
        'colAttorneyAmountPaid
        '
        Me.colAttorneyAmountPaid.Caption = "Attorney Settlement Paid"
        Me.colAttorneyAmountPaid.FieldName = "AttorneyAmountPaid"
        Me.colAttorneyAmountPaid.Name = "colAttorneyAmountPaid"
        Me.colAttorneyAmountPaid.OptionsColumn.ReadOnly = True
        Me.colAttorneyAmountPaid.Width = 102
        '
        'colAllowedAmount
        '
        Me.colAllowedAmount.Caption = "Allowed Amt"
        Me.colAllowedAmount.FieldName = "AllowedAmount"
        Me.colAllowedAmount.Name = "colAllowedAmount"
        Me.colAllowedAmount.OptionsColumn.ReadOnly = True
        Me.colAllowedAmount.Width = 81
        '
        'colUnappliedAmount
        '
        Me.colUnappliedAmount.Caption = "Unapplied Amt"
        Me.colUnappliedAmount.FieldName = "UnappliedAmount"
        Me.colUnappliedAmount.Name = "colUnappliedAmount"
        Me.colUnappliedAmount.OptionsColumn.ReadOnly = True
        Me.colUnappliedAmount.Width = 91
        '
        'colCopayment_Expected_Amount
        '
        Me.colCopayment_Expected_Amount.Caption = "Copayment Expected Amount"
        Me.colCopayment_Expected_Amount.FieldName = "CopymentExpectedAmount"
        Me.colCopayment_Expected_Amount.Name = "colCopayment_Expected_Amount"
        Me.colCopayment_Expected_Amount.OptionsColumn.ReadOnly = True
        Me.colCopayment_Expected_Amount.Width = 111
        '
        'colCopayment_Amount_Paid
        '
        Me.colCopayment_Amount_Paid.Caption = "Copayment Amount Paid"
        Me.colCopayment_Amount_Paid.FieldName = "CopayAmountPaid"
        Me.colCopayment_Amount_Paid.Name = "colCopayment_Amount_Paid"
        Me.colCopayment_Amount_Paid.OptionsColumn.ReadOnly = True
        Me.colCopayment_Amount_Paid.Width = 90
        '
        'colNDCUnitPrice
        '
        Me.colNDCUnitPrice.Caption = "NDC Unit Price"
        Me.colNDCUnitPrice.FieldName = "NDCUnitPrice"
        Me.colNDCUnitPrice.Name = "colNDCUnitPrice"
        Me.colNDCUnitPrice.OptionsColumn.ReadOnly = True
        Me.colNDCUnitPrice.Width = 85
        '
        'colNDCUnitCount
        '
        Me.colNDCUnitCount.Caption = "NDC Unit Count"
        Me.colNDCUnitCount.FieldName = "NDCUnitCount"
        Me.colNDCUnitCount.Name = "colNDCUnitCount"
        Me.colNDCUnitCount.OptionsColumn.ReadOnly = True
        Me.colNDCUnitCount.Width = 91
        '
        'colPurchSvcAmt
        '
        Me.colPurchSvcAmt.Caption = "Purch Svc Amt"
        Me.colPurchSvcAmt.FieldName = "PurchSvcAmt"
        Me.colPurchSvcAmt.Name = "colPurchSvcAmt"
        Me.colPurchSvcAmt.OptionsColumn.ReadOnly = True
        Me.colPurchSvcAmt.Width = 85
        '
        'colDepositID
        '
        Me.colDepositID.Caption = "Deposit ID"
        Me.colDepositID.FieldName = "DepositID"
        Me.colDepositID.Name = "colDepositID"
        Me.colDepositID.OptionsColumn.ReadOnly = True
        Me.colDepositID.Width = 69
        '
        'colStatementNumber
        '
        Me.colStatementNumber.Caption = "Statement Number Paid"
        Me.colStatementNumber.FieldName = "StatementNumber"
        Me.colStatementNumber.Name = "colStatementNumber"
        Me.colStatementNumber.OptionsColumn.ReadOnly = True
        Me.colStatementNumber.Width = 109
        '
        'colQuantity
        '
        Me.colQuantity.Caption = "Quantity"
        Me.colQuantity.FieldName = "Quantity"
        Me.colQuantity.Name = "colQuantity"
        Me.colQuantity.OptionsColumn.ReadOnly = True
        Me.colQuantity.Width = 64
        '
        'colDocumentNumber
        '
        Me.colDocumentNumber.Caption = "Document Number"
        Me.colDocumentNumber.FieldName = "DocumentNumber"
        Me.colDocumentNumber.Name = "colDocumentNumber"
        Me.colDocumentNumber.OptionsColumn.ReadOnly = True
        Me.colDocumentNumber.Width = 81
        '
        'colDescription
        '
        Me.colDescription.Caption = "Description"
        Me.colDescription.FieldName = "Description"
        Me.colDescription.Name = "colDescription"
        Me.colDescription.OptionsColumn.ReadOnly = True
        '
        'colInsuranceCategory
        '
        Me.colInsuranceCategory.Caption = "Insurance Category"
        Me.colInsuranceCategory.FieldName = "InsuranceCategory"
        Me.colInsuranceCategory.Name = "colInsuranceCategory"
        Me.colInsuranceCategory.OptionsColumn.ReadOnly = True
        Me.colInsuranceCategory.Width = 85
        '
        'colTypeofService
        '
        Me.colTypeofService.Caption = "IDTF"
        Me.colTypeofService.FieldName = "TypeofService"
        Me.colTypeofService.Name = "colTypeofService"
        Me.colTypeofService.OptionsColumn.ReadOnly = True
        Me.colTypeofService.Width = 40
        '
        'colVisitSeriesID
        '
        Me.colVisitSeriesID.Caption = "Visit Series ID"
        Me.colVisitSeriesID.FieldName = "VisitSeriesID"
        Me.colVisitSeriesID.Name = "colVisitSeriesID"
        Me.colVisitSeriesID.OptionsColumn.ReadOnly = True
        Me.colVisitSeriesID.Width = 81
        '
        'colDocumentationType
        '
        Me.colDocumentationType.Caption = "Doc Type"
        Me.colDocumentationType.FieldName = "DocumentationType"
        Me.colDocumentationType.Name = "colDocumentationType"
        Me.colDocumentationType.OptionsColumn.ReadOnly = True
        Me.colDocumentationType.ToolTip = "Property DocumentationType"
        Me.colDocumentationType.Width = 73
        '
        'colDocumentation
        '
        Me.colDocumentation.Caption = "Documentation"
        Me.colDocumentation.FieldName = "Documentation"
        Me.colDocumentation.Name = "colDocumentation"
        Me.colDocumentation.OptionsColumn.ReadOnly = True
        Me.colDocumentation.Width = 94
        '
        'colDiagnosis1Description
        '
        Me.colDiagnosis1Description.Caption = "Diag 1 Description"
        Me.colDiagnosis1Description.FieldName = "Diagnosis1Description"
        Me.colDiagnosis1Description.Name = "colDiagnosis1Description"
        Me.colDiagnosis1Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis1Description.Width = 138
        '
        'colDiagnosis2Description
        '
        Me.colDiagnosis2Description.Caption = "Diag 2 Description"
        Me.colDiagnosis2Description.FieldName = "Diagnosis2Description"
        Me.colDiagnosis2Description.Name = "colDiagnosis2Description"
        Me.colDiagnosis2Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis2Description.Width = 138
        '
        'colDiagnosis3Description
        '
        Me.colDiagnosis3Description.Caption = "Diag 3 Description"
        Me.colDiagnosis3Description.FieldName = "Diagnosis3Description"
        Me.colDiagnosis3Description.Name = "colDiagnosis3Description"
        Me.colDiagnosis3Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis3Description.Width = 138
        '
        'colDiagnosis4Description
        '
        Me.colDiagnosis4Description.Caption = "Diag 4 Description"
        Me.colDiagnosis4Description.FieldName = "Diagnosis4Description"
        Me.colDiagnosis4Description.Name = "colDiagnosis4Description"
        Me.colDiagnosis4Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis4Description.Width = 138
        '
        'colDiagnosis_5_Description
        '
        Me.colDiagnosis_5_Description.Caption = "Diagnosis 5 Description"
        Me.colDiagnosis_5_Description.FieldName = "Diagnosis5Description"
        Me.colDiagnosis_5_Description.Name = "colDiagnosis_5_Description"
        Me.colDiagnosis_5_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_5_Description.Width = 138
        '
        'colDiagnosis_6_Description
        '
        Me.colDiagnosis_6_Description.Caption = "Diagnosis 6 Description"
        Me.colDiagnosis_6_Description.FieldName = "Diagnosis6Description"
        Me.colDiagnosis_6_Description.Name = "colDiagnosis_6_Description"
        Me.colDiagnosis_6_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_6_Description.Width = 138
        '
        'colDiagnosis_7_Description
        '
        Me.colDiagnosis_7_Description.Caption = "Diagnosis 7 Description"
        Me.colDiagnosis_7_Description.FieldName = "Diagnosis7Description"
        Me.colDiagnosis_7_Description.Name = "colDiagnosis_7_Description"
        Me.colDiagnosis_7_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_7_Description.Width = 138
        '
        'colDiagnosis_8_Description
        '
        Me.colDiagnosis_8_Description.Caption = "Diagnosis 8 Description"
        Me.colDiagnosis_8_Description.FieldName = "Diagnosis8Description"
        Me.colDiagnosis_8_Description.Name = "colDiagnosis_8_Description"
        Me.colDiagnosis_8_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_8_Description.Width = 138
        '
        'colDiagnosis_9_Description
        '
        Me.colDiagnosis_9_Description.Caption = "Diagnosis 9 Description"
        Me.colDiagnosis_9_Description.FieldName = "Diagnosis9Description"
        Me.colDiagnosis_9_Description.Name = "colDiagnosis_9_Description"
        Me.colDiagnosis_9_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_9_Description.Width = 138
        '
        'colDiagnosis_10_Description
        '
        Me.colDiagnosis_10_Description.Caption = "Diagnosis 10 Description"
        Me.colDiagnosis_10_Description.FieldName = "Diagnosis10Description"
        Me.colDiagnosis_10_Description.Name = "colDiagnosis_10_Description"
        Me.colDiagnosis_10_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_10_Description.Width = 138
        '
        'colDiagnosis_11_Description
        '
        Me.colDiagnosis_11_Description.Caption = "Diagnosis 11 Description"
        Me.colDiagnosis_11_Description.FieldName = "Diagnosis11Description"
        Me.colDiagnosis_11_Description.Name = "colDiagnosis_11_Description"
        Me.colDiagnosis_11_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_11_Description.Width = 138
        '
        'colDiagnosis_12_Description
        '
        Me.colDiagnosis_12_Description.Caption = "Diagnosis 12 Description"
        Me.colDiagnosis_12_Description.FieldName = "Diagnosis12Description"
        Me.colDiagnosis_12_Description.Name = "colDiagnosis_12_Description"
        Me.colDiagnosis_12_Description.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_12_Description.Width = 138
        '
        'colDiagnosis_Code5
        '
        Me.colDiagnosis_Code5.Caption = "Diag 5"
        Me.colDiagnosis_Code5.FieldName = "Diagnosis5"
        Me.colDiagnosis_Code5.Name = "colDiagnosis_Code5"
        Me.colDiagnosis_Code5.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code5.Width = 80
        '
        'colDiagnosis_Code6
        '
        Me.colDiagnosis_Code6.Caption = "Diag 6"
        Me.colDiagnosis_Code6.FieldName = "Diagnosis6"
        Me.colDiagnosis_Code6.Name = "colDiagnosis_Code6"
        Me.colDiagnosis_Code6.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code6.Width = 80
        '
        'colDiagnosis_Code7
        '
        Me.colDiagnosis_Code7.Caption = "Diag 7"
        Me.colDiagnosis_Code7.FieldName = "Diagnosis7"
        Me.colDiagnosis_Code7.Name = "colDiagnosis_Code7"
        Me.colDiagnosis_Code7.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code7.Width = 80
        '
        'colDiagnosis_Code8
        '
        Me.colDiagnosis_Code8.Caption = "Diag 8"
        Me.colDiagnosis_Code8.FieldName = "Diagnosis8"
        Me.colDiagnosis_Code8.Name = "colDiagnosis_Code8"
        Me.colDiagnosis_Code8.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code8.Width = 80
        '
        'colDiagnosis_Code9
        '
        Me.colDiagnosis_Code9.Caption = "Diag 9"
        Me.colDiagnosis_Code9.FieldName = "Diagnosis9"
        Me.colDiagnosis_Code9.Name = "colDiagnosis_Code9"
        Me.colDiagnosis_Code9.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code9.Width = 80
        '
        'colDiagnosis_Code10
        '
        Me.colDiagnosis_Code10.Caption = "Diagnosis Code 10"
        Me.colDiagnosis_Code10.FieldName = "Diagnosis10"
        Me.colDiagnosis_Code10.Name = "colDiagnosis_Code10"
        Me.colDiagnosis_Code10.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code10.Width = 86
        '
        'colDiagnosis_Code11
        '
        Me.colDiagnosis_Code11.Caption = "Diagnosis Code 11"
        Me.colDiagnosis_Code11.FieldName = "Diagnosis11"
        Me.colDiagnosis_Code11.Name = "colDiagnosis_Code11"
        Me.colDiagnosis_Code11.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code11.Width = 86
        '
        'colDiagnosis_Code12
        '
        Me.colDiagnosis_Code12.Caption = "Diagnosis Code 12"
        Me.colDiagnosis_Code12.FieldName = "Diagnosis12"
        Me.colDiagnosis_Code12.Name = "colDiagnosis_Code12"
        Me.colDiagnosis_Code12.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code12.Width = 86
        '
        'colDiagnosis_Code1_POA
        '
        Me.colDiagnosis_Code1_POA.Caption = "Diagnosis Code 1 POA"
        Me.colDiagnosis_Code1_POA.FieldName = "Diagnosis1POA"
        Me.colDiagnosis_Code1_POA.Name = "colDiagnosis_Code1_POA"
        Me.colDiagnosis_Code1_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code1_POA.Width = 131
        '
        'colDiagnosis_Code2_POA
        '
        Me.colDiagnosis_Code2_POA.Caption = "Diagnosis Code 2 POA"
        Me.colDiagnosis_Code2_POA.FieldName = "Diagnosis2POA"
        Me.colDiagnosis_Code2_POA.Name = "colDiagnosis_Code2_POA"
        Me.colDiagnosis_Code2_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code2_POA.Width = 131
        '
        'colDiagnosis_Code3_POA
        '
        Me.colDiagnosis_Code3_POA.Caption = "Diagnosis Code 3 POA"
        Me.colDiagnosis_Code3_POA.FieldName = "Diagnosis3POA"
        Me.colDiagnosis_Code3_POA.Name = "colDiagnosis_Code3_POA"
        Me.colDiagnosis_Code3_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code3_POA.Width = 131
        '
        'colDiagnosis_Code4_POA
        '
        Me.colDiagnosis_Code4_POA.Caption = "Diagnosis Code 4 POA"
        Me.colDiagnosis_Code4_POA.FieldName = "Diagnosis4POA"
        Me.colDiagnosis_Code4_POA.Name = "colDiagnosis_Code4_POA"
        Me.colDiagnosis_Code4_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code4_POA.Width = 131
        '
        'colDiagnosis_Code5_POA
        '
        Me.colDiagnosis_Code5_POA.Caption = "Diagnosis Code 5 POA"
        Me.colDiagnosis_Code5_POA.FieldName = "Diagnosis5POA"
        Me.colDiagnosis_Code5_POA.Name = "colDiagnosis_Code5_POA"
        Me.colDiagnosis_Code5_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code5_POA.Width = 131
        '
        'colDiagnosis_Code6_POA
        '
        Me.colDiagnosis_Code6_POA.Caption = "Diagnosis Code 6 POA"
        Me.colDiagnosis_Code6_POA.FieldName = "Diagnosis6POA"
        Me.colDiagnosis_Code6_POA.Name = "colDiagnosis_Code6_POA"
        Me.colDiagnosis_Code6_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code6_POA.Width = 131
        '
        'colDiagnosis_Code7_POA
        '
        Me.colDiagnosis_Code7_POA.Caption = "Diagnosis Code 7 POA"
        Me.colDiagnosis_Code7_POA.FieldName = "Diagnosis7POA"
        Me.colDiagnosis_Code7_POA.Name = "colDiagnosis_Code7_POA"
        Me.colDiagnosis_Code7_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code7_POA.Width = 131
        '
        'colDiagnosis_Code8_POA
        '
        Me.colDiagnosis_Code8_POA.Caption = "Diagnosis Code 8 POA"
        Me.colDiagnosis_Code8_POA.FieldName = "Diagnosis8POA"
        Me.colDiagnosis_Code8_POA.Name = "colDiagnosis_Code8_POA"
        Me.colDiagnosis_Code8_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code8_POA.Width = 131
        '
        'colDiagnosis_Code9_POA
        '
        Me.colDiagnosis_Code9_POA.Caption = "Diagnosis Code 9 POA"
        Me.colDiagnosis_Code9_POA.FieldName = "Diagnosis9POA"
        Me.colDiagnosis_Code9_POA.Name = "colDiagnosis_Code9_POA"
        Me.colDiagnosis_Code9_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code9_POA.Width = 131
        '
        'colDiagnosis_Code10_POA
        '
        Me.colDiagnosis_Code10_POA.Caption = "Diagnosis Code 10 POA"
        Me.colDiagnosis_Code10_POA.FieldName = "Diagnosis10POA"
        Me.colDiagnosis_Code10_POA.Name = "colDiagnosis_Code10_POA"
        Me.colDiagnosis_Code10_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code10_POA.Width = 137
        '
        'colDiagnosis_Code11_POA
        '
        Me.colDiagnosis_Code11_POA.Caption = "Diagnosis Code 11 POA"
        Me.colDiagnosis_Code11_POA.FieldName = "Diagnosis11POA"
        Me.colDiagnosis_Code11_POA.Name = "colDiagnosis_Code11_POA"
        Me.colDiagnosis_Code11_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code11_POA.Width = 137
        '
        'colDiagnosis_Code12_POA
        '
        Me.colDiagnosis_Code12_POA.Caption = "Diagnosis Code 12 POA"
        Me.colDiagnosis_Code12_POA.FieldName = "Diagnosis12POA"
        Me.colDiagnosis_Code12_POA.Name = "colDiagnosis_Code12_POA"
        Me.colDiagnosis_Code12_POA.OptionsColumn.ReadOnly = True
        Me.colDiagnosis_Code12_POA.Width = 137
        '
        'colNDCUnitMeasurement
        '
        Me.colNDCUnitMeasurement.Caption = "NDC Unit Measurement"
        Me.colNDCUnitMeasurement.FieldName = "NDCUnitMeasurement"
        Me.colNDCUnitMeasurement.Name = "colNDCUnitMeasurement"
        Me.colNDCUnitMeasurement.OptionsColumn.ReadOnly = True
        Me.colNDCUnitMeasurement.Width = 127
        '
        'colNDCPrescriptionNumber
        '
        Me.colNDCPrescriptionNumber.Caption = "NDC Prescription Number"
        Me.colNDCPrescriptionNumber.FieldName = "NDCPrescriptionNumber"
        Me.colNDCPrescriptionNumber.Name = "colNDCPrescriptionNumber"
        Me.colNDCPrescriptionNumber.OptionsColumn.ReadOnly = True
        Me.colNDCPrescriptionNumber.Width = 136
        '
        'colNDCRefIDQualifier
        '
        Me.colNDCRefIDQualifier.Caption = "NDC Ref ID Qualifier"
        Me.colNDCRefIDQualifier.FieldName = "NDCRefIDQualifier"
        Me.colNDCRefIDQualifier.Name = "colNDCRefIDQualifier"
        Me.colNDCRefIDQualifier.OptionsColumn.ReadOnly = True
        Me.colNDCRefIDQualifier.Width = 111
        '
        'colClaimRejectionCode
        '
        Me.colClaimRejectionCode.Caption = "Claim Rej Code"
        Me.colClaimRejectionCode.FieldName = "ClaimRejectionCode"
        Me.colClaimRejectionCode.Name = "colClaimRejectionCode"
        Me.colClaimRejectionCode.OptionsColumn.ReadOnly = True
        Me.colClaimRejectionCode.ToolTip = "Claim Rejection Code"
        Me.colClaimRejectionCode.Width = 94
        '
        'colCopay_Status_Code
        '
        Me.colCopay_Status_Code.Caption = "Copay Status Code"
        Me.colCopay_Status_Code.FieldName = "CopayStatusCode"
        Me.colCopay_Status_Code.Name = "colCopay_Status_Code"
        Me.colCopay_Status_Code.OptionsColumn.ReadOnly = True
        Me.colCopay_Status_Code.Width = 121
        '
        'colQuantity_Qualifier
        '
        Me.colQuantity_Qualifier.Caption = "Quantity Qualifier"
        Me.colQuantity_Qualifier.FieldName = "QuantityQualifier"
        Me.colQuantity_Qualifier.Name = "colQuantity_Qualifier"
        Me.colQuantity_Qualifier.OptionsColumn.ReadOnly = True
        Me.colQuantity_Qualifier.Width = 110
        '
        'colPrimary_RunID
        '
        Me.colPrimary_RunID.Caption = "Primary Run ID"
        Me.colPrimary_RunID.FieldName = "PrimaryRunID"
        Me.colPrimary_RunID.Name = "colPrimary_RunID"
        Me.colPrimary_RunID.OptionsColumn.ReadOnly = True
        Me.colPrimary_RunID.Width = 94
        '
        'colSecondary_RunID
        '
        Me.colSecondary_RunID.Caption = "Secondary Run ID"
        Me.colSecondary_RunID.FieldName = "SecondaryRunID"
        Me.colSecondary_RunID.Name = "colSecondary_RunID"
        Me.colSecondary_RunID.OptionsColumn.ReadOnly = True
        Me.colSecondary_RunID.Width = 109
        '
        'colTertiary_RunID
        '
        Me.colTertiary_RunID.Caption = "Tertiary Run ID"
        Me.colTertiary_RunID.FieldName = "TertiaryRunID"
        Me.colTertiary_RunID.Name = "colTertiary_RunID"
        Me.colTertiary_RunID.OptionsColumn.ReadOnly = True
        Me.colTertiary_RunID.Width = 96
        '
        'colUB04_Box49
        '
        Me.colUB04_Box49.Caption = "UB04Box49"
        Me.colUB04_Box49.FieldName = "UB04Box49"
        Me.colUB04_Box49.Name = "colUB04_Box49"
        Me.colUB04_Box49.OptionsColumn.ReadOnly = True
        Me.colUB04_Box49.Width = 83
        '
        'colImmunizationBatchNumber
        '
        Me.colImmunizationBatchNumber.Caption = "Immunization Batch Number"
        Me.colImmunizationBatchNumber.FieldName = "ImmunizationBatchNumber"
        Me.colImmunizationBatchNumber.Name = "colImmunizationBatchNumber"
        Me.colImmunizationBatchNumber.OptionsColumn.ReadOnly = True
        Me.colImmunizationBatchNumber.Width = 101
        '
        'GridControl1
        '
        Me.GridControl1.DataSource = Me.ClaimsBindingSource
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Name = ""
        GridLevelNode1.LevelTemplate = Me.ServicesView
        GridLevelNode1.RelationName = "ClaimServices"
        GridLevelNode2.LevelTemplate = Me.HistorysView
        GridLevelNode2.RelationName = "ClaimHistory"
        GridLevelNode3.LevelTemplate = Me.EditsView
        GridLevelNode3.RelationName = "ClaimEdits"
        Me.GridControl1.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {GridLevelNode1, GridLevelNode2, GridLevelNode3})
        Me.GridControl1.Location = New System.Drawing.Point(0, 27)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.cbBillingMethod, Me.lbReceiverList, Me.lbProviderList, Me.lbClaimStatusList, Me.lbPoSList, Me.lbFacilityList, Me.ckSend, Me.cbEditStatus, Me.cbServiceEditStatus, Me.lbBillingMethod, Me.leReference, Me.lbHistoryActivityType, Me.leHistRef, Me.tbGeneralText})
        Me.GridControl1.ShowOnlyPredefinedDetails = True
        Me.GridControl1.Size = New System.Drawing.Size(740, 365)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.HistorysView, Me.EditsView, Me.GridView1, Me.ServicesView})
        '
        'ClaimsBindingSource
        '
        Me.ClaimsBindingSource.DataSource = GetType(MS17.Claims)
        '
        'HistorysView
        '
        Me.HistorysView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colActivityDate, Me.colEMCReceiver, Me.colGroup, Me.colUserCode1, Me.colEntryNumber1, Me.colInterchange, Me.colClaimNumber1, Me.colActivityType, Me.colHistRef})
        Me.HistorysView.CustomizationFormBounds = New System.Drawing.Rectangle(806, 477, 208, 168)
        Me.HistorysView.GridControl = Me.GridControl1
        Me.HistorysView.Name = "HistorysView"
        Me.HistorysView.OptionsFilter.UseNewCustomFilterDialog = True
        Me.HistorysView.OptionsLayout.StoreAllOptions = True
        Me.HistorysView.OptionsView.ColumnAutoWidth = False
        Me.HistorysView.OptionsView.ShowGroupPanel = False
        Me.HistorysView.ViewCaption = "Claim Histories"
        '
        'colActivityDate
        '
        Me.colActivityDate.Caption = "Received Date"
        Me.colActivityDate.DisplayFormat.FormatString = "d"
        Me.colActivityDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colActivityDate.FieldName = "ActivityDate"
        Me.colActivityDate.Name = "colActivityDate"
        Me.colActivityDate.OptionsColumn.ReadOnly = True
        Me.colActivityDate.ToolTip = "Received Date"
        Me.colActivityDate.Visible = True
        Me.colActivityDate.VisibleIndex = 1
        Me.colActivityDate.Width = 89
        '
        'colEMCReceiver
        '
        Me.colEMCReceiver.Caption = "ER"
        Me.colEMCReceiver.FieldName = "EMCReceiver"
        Me.colEMCReceiver.Name = "colEMCReceiver"
        Me.colEMCReceiver.OptionsColumn.ReadOnly = True
        Me.colEMCReceiver.ToolTip = "EMC Receiver"
        Me.colEMCReceiver.Visible = True
        Me.colEMCReceiver.VisibleIndex = 2
        Me.colEMCReceiver.Width = 62
        '
        'colGroup
        '
        Me.colGroup.Caption = "G"
        Me.colGroup.FieldName = "Group"
        Me.colGroup.Name = "colGroup"
        Me.colGroup.OptionsColumn.ReadOnly = True
        Me.colGroup.ToolTip = "Group Number"
        Me.colGroup.Visible = True
        Me.colGroup.VisibleIndex = 4
        Me.colGroup.Width = 57
        '
        'colUserCode1
        '
        Me.colUserCode1.Caption = "User Code"
        Me.colUserCode1.FieldName = "UserCode"
        Me.colUserCode1.Name = "colUserCode1"
        Me.colUserCode1.OptionsColumn.ReadOnly = True
        Me.colUserCode1.ToolTip = "User Code"
        Me.colUserCode1.Visible = True
        Me.colUserCode1.VisibleIndex = 5
        Me.colUserCode1.Width = 47
        '
        'colEntryNumber1
        '
        Me.colEntryNumber1.Caption = "Entry Number"
        Me.colEntryNumber1.FieldName = "EntryNumber"
        Me.colEntryNumber1.Name = "colEntryNumber1"
        Me.colEntryNumber1.OptionsColumn.ReadOnly = True
        Me.colEntryNumber1.ToolTip = "Entry Number"
        Me.colEntryNumber1.Width = 233
        '
        'colInterchange
        '
        Me.colInterchange.Caption = "Interchange"
        Me.colInterchange.FieldName = "Interchange"
        Me.colInterchange.Name = "colInterchange"
        Me.colInterchange.OptionsColumn.ReadOnly = True
        Me.colInterchange.ToolTip = "Interchange"
        Me.colInterchange.Visible = True
        Me.colInterchange.VisibleIndex = 3
        Me.colInterchange.Width = 77
        '
        'colClaimNumber1
        '
        Me.colClaimNumber1.Caption = "Claim ID"
        Me.colClaimNumber1.FieldName = "ClaimNumber"
        Me.colClaimNumber1.Name = "colClaimNumber1"
        Me.colClaimNumber1.OptionsColumn.ReadOnly = True
        Me.colClaimNumber1.ToolTip = "Claim Number"
        Me.colClaimNumber1.Width = 267
        '
        'colActivityType
        '
        Me.colActivityType.Caption = "Activity"
        Me.colActivityType.ColumnEdit = Me.lbHistoryActivityType
        Me.colActivityType.FieldName = "ActivityType"
        Me.colActivityType.Name = "colActivityType"
        Me.colActivityType.OptionsColumn.ReadOnly = True
        Me.colActivityType.ToolTip = "Activity Type"
        Me.colActivityType.Visible = True
        Me.colActivityType.VisibleIndex = 0
        Me.colActivityType.Width = 136
        '
        'lbHistoryActivityType
        '
        Me.lbHistoryActivityType.AutoHeight = False
        Me.lbHistoryActivityType.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbHistoryActivityType.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID", "Id", 37, DevExpress.Utils.FormatType.Numeric, "", True, DevExpress.Utils.HorzAlignment.Far, DevExpress.Data.ColumnSortOrder.None), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ActivityType", "Type", 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbHistoryActivityType.DataSource = Me.HistoryActivityTypeBindingSource
        Me.lbHistoryActivityType.DisplayMember = "ActivityType"
        Me.lbHistoryActivityType.Name = "lbHistoryActivityType"
        Me.lbHistoryActivityType.ValueMember = "ID"
        '
        'HistoryActivityTypeBindingSource
        '
        Me.HistoryActivityTypeBindingSource.DataSource = GetType(CMLibrary.HistoryActivityType)
        '
        'colHistRef
        '
        Me.colHistRef.Caption = "Reference"
        Me.colHistRef.ColumnEdit = Me.leHistRef
        Me.colHistRef.FieldName = "HistoryReference"
        Me.colHistRef.Name = "colHistRef"
        Me.colHistRef.OptionsColumn.ReadOnly = True
        Me.colHistRef.Visible = True
        Me.colHistRef.VisibleIndex = 6
        Me.colHistRef.Width = 164
        '
        'leHistRef
        '
        Me.leHistRef.AutoHeight = False
        Me.leHistRef.Name = "leHistRef"
        '
        'EditsView
        '
        Me.EditsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colMessage, Me.colSource, Me.colSeverity, Me.colReference})
        Me.EditsView.GridControl = Me.GridControl1
        Me.EditsView.Name = "EditsView"
        Me.EditsView.OptionsFilter.UseNewCustomFilterDialog = True
        Me.EditsView.OptionsLayout.StoreAllOptions = True
        Me.EditsView.OptionsView.ColumnAutoWidth = False
        Me.EditsView.OptionsView.ShowGroupPanel = False
        Me.EditsView.ViewCaption = "Claim Edits"
        '
        'colMessage
        '
        Me.colMessage.Caption = "Edit Message"
        Me.colMessage.FieldName = "Message"
        Me.colMessage.Name = "colMessage"
        Me.colMessage.OptionsColumn.ReadOnly = True
        Me.colMessage.Visible = True
        Me.colMessage.VisibleIndex = 2
        Me.colMessage.Width = 255
        '
        'colSource
        '
        Me.colSource.Caption = "Type"
        Me.colSource.FieldName = "Source"
        Me.colSource.Name = "colSource"
        Me.colSource.OptionsColumn.ReadOnly = True
        Me.colSource.Visible = True
        Me.colSource.VisibleIndex = 1
        '
        'colSeverity
        '
        Me.colSeverity.Caption = "Severity"
        Me.colSeverity.FieldName = "Severity"
        Me.colSeverity.Name = "colSeverity"
        Me.colSeverity.OptionsColumn.ReadOnly = True
        Me.colSeverity.Visible = True
        Me.colSeverity.VisibleIndex = 0
        Me.colSeverity.Width = 58
        '
        'colReference
        '
        Me.colReference.Caption = "Reference"
        Me.colReference.ColumnEdit = Me.leReference
        Me.colReference.FieldName = "Reference"
        Me.colReference.Name = "colReference"
        Me.colReference.Visible = True
        Me.colReference.VisibleIndex = 3
        Me.colReference.Width = 291
        '
        'leReference
        '
        Me.leReference.AutoHeight = False
        Me.leReference.Name = "leReference"
        Me.leReference.SingleClick = True
        Me.leReference.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSend, Me.colClaimNumber, Me.colChartNumber, Me.colCaseNumber, Me.colFullName, Me.colEditStatus, Me.colProvider, Me.colFacility, Me.colInsuranceCarrier1, Me.colClaimStatus1, Me.colPrimaryBillingMethod, Me.colBatchNumber1, Me.colPrimaryBillingDate, Me.colInsuranceCarrier2, Me.colClaimStatus2, Me.colSecondaryBillingMethod, Me.colBatchNumber2, Me.colSecondaryBillingDate, Me.colEMCReceiver2, Me.colDiagnosisCode1, Me.colDiagnosisCode2, Me.colDiagnosisCode3, Me.colDiagnosisCode4, Me.colInsuranceCarrier3, Me.colClaimStatus3, Me.colTertiaryBillingMethod, Me.colBatchNumber3, Me.colTertiaryBillingDate, Me.colDateCreated, Me.colServiceFrom, Me.colTertiarySubmissionCount, Me.colIsEdited, Me.colActiveReceiver, Me.colIndicator1, Me.colBillingCode, Me.colEMCReceiver1, Me.colEMCReceiver3, Me.colEditsPassed, Me.colPrimarySubmissionCount, Me.colDateModified, Me.colUserCode, Me.colFrequencyType, Me.colFirstName, Me.colInitialBillingDate3, Me.colInitialBillingDate2, Me.colInitialBillingDate1, Me.colPlaceOfService, Me.colMiddleInitial, Me.colSecondarySubmissionCount, Me.colLastName, Me.colComment, Me.colDiagnosisCode5, Me.colDiagnosisCode6, Me.colDiagnosisCode7, Me.colDiagnosisCode8, Me.colDiagnosisCode9, Me.colDiagnosisCode10, Me.colDiagnosisCode11, Me.colDiagnosisCode12})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(770, 396, 208, 189)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupCount = 1
        Me.GridView1.HorzScrollStep = 10
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowIncrementalSearch = True
        Me.GridView1.OptionsFilter.UseNewCustomFilterDialog = True
        Me.GridView1.OptionsLayout.StoreDataSettings = False
        Me.GridView1.OptionsPrint.AutoWidth = False
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsSelection.MultiSelect = True
        Me.GridView1.OptionsView.ColumnAutoWidth = False
    End Sub

End Class
