' Declares the controls and instance state of a claims editor window that derives from
' CMLibrary.WinPart and implements PMS.IClaimsEditor. A DevExpress BarManager with one bar, four
' dock controls and many buttons, submenus, check items, list items and bar editors supplies the
' commands. One GridControl and four GridView fields, named for claims, services, history and
' edits, show rows through many GridColumn fields. Repository editors give columns and bar editors
' their in-place editing, several fed by BindingSource fields. The DesignerGenerated attribute
' makes the compiler expect every constructor to call InitializeComponent.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports CMLibrary
Imports PMS

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ClaimsEditor
    Inherits CMLibrary.WinPart
    Implements PMS.IClaimsEditor

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The BarManager owns every bar, bar item and dock control below; an item appears on screen
    ''' only through a link on a bar or submenu, so an item declared here but never linked stays
    ''' invisible.
    ''' </summary>
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    ''' <summary>
    ''' A Bar is a strip of item links that the BarManager docks to one of the four dock controls or
    ''' floats; the order of its links, not the order of these fields, decides the order of buttons
    ''' on screen.
    ''' </summary>
    Friend WithEvents mnClaimsEditor As DevExpress.XtraBars.Bar
    ''' <summary>
    ''' The four dock controls mark the top, bottom, left and right edges where bars may dock, and
    ''' the BarManager needs all of them on the form to lay out docked bars.
    ''' </summary>
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    ''' <summary>
    ''' Bar button items raise ItemClick when pressed; because these fields are WithEvents, a method
    ''' in this class with a Handles clause on, for example, btSave.ItemClick runs on each click.
    ''' </summary>
    Friend WithEvents btSave As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btCancel As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' One GridControl can own several views: a main view, plus level views that open as detail
    ''' rows under a master row; GridView1, ServicesView, HistorysView and EditsView are the
    ''' GridView fields of this class.
    ''' </summary>
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' WithEvents turns this field into a property, so assigning a different GridView to GridView1
    ''' moves any Handles-bound handlers from the old view to the new one.
    ''' </summary>
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' A BarSubItem opens a drop-down of its own item links; mnuSend, mnuSelect, mnuSendClaims,
    ''' mnuValidate, mnuStatusRequests, mnuEligibility and the numbered BarSubItem fields group
    ''' commands, and opening one raises its Popup event.
    ''' </summary>
    Friend WithEvents mnuSend As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btSendAllStatus As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuSelect As DevExpress.XtraBars.BarSubItem
    ''' <summary>
    ''' A BarCheckItem flips its Checked value on each click and raises CheckedChanged;
    ''' ckExcludeDone, ckPrimaryNotDone and ckSecondaryNotDone each keep their own state, so several
    ''' can be checked at once unless they share a GroupIndex.
    ''' </summary>
    Friend WithEvents ckExcludeDone As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents btPrint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btAddRemove As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' A BindingSource stands between bound controls and a list, keeps a current position and
    ''' passes on list change notifications; ClaimsBindingSource and each pick-list binding source
    ''' are separate objects, so moving the position in one leaves the others where they were.
    ''' </summary>
    Friend WithEvents ClaimsBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' Each GridColumn shows one field of its view's rows, picked by its FieldName rather than by
    ''' this variable's name, so renaming a property on the row type leaves its column blank with no
    ''' compile error.
    ''' </summary>
    Friend WithEvents colDateCreated As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEditStatus As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' colInsuranceCarrier1 to colInsuranceCarrier3 form a numbered set, as do the batch number,
    ''' receiver, claim status, initial billing date and accept-assignment columns; here the digit
    ''' is part of the name pattern rather than a tie-breaker.
    ''' </summary>
    Friend WithEvents colInsuranceCarrier1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsuranceCarrier2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsuranceCarrier3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClaimNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCaseNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTertiarySubmissionCount As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' colIsEdited and colIsEdited1, like colEditsPassed and colEditsPassed1 or colEditStatus and
    ''' colEditStatus1, need different names because field names must be unique within a class; the
    ''' appended 1 separates the two variables and says nothing else about the column.
    ''' </summary>
    Friend WithEvents colIsEdited As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colIndicator1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBillingCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBatchNumber1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBatchNumber3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBatchNumber2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEMCReceiver1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEMCReceiver2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEMCReceiver3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClaimStatus1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFullName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEditsPassed As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrimarySubmissionCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDateModified As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrimaryBillingDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClaimStatus2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClaimStatus3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTertiaryBillingMethod As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSecondaryBillingDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProvider As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSend As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrimaryBillingMethod As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFrequencyType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFirstName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInitialBillingDate3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInitialBillingDate2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInitialBillingDate1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPlaceOfService As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFacility As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colChartNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMiddleInitial As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSecondarySubmissionCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLastName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSecondaryBillingMethod As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colComment As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTertiaryBillingDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode4 As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' ServicesView is a separate GridView from GridView1, so its columns, sorting, filtering and
    ''' focused row are kept apart from those of the main view.
    ''' </summary>
    Friend WithEvents ServicesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDateFrom As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttendingProvider As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGuarantorAmountPaid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEntryNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDateTo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance2AmountPaid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilledToInsured1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilledToInsured3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilledToInsured2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdjustmentAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProcedureCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance3AmountPaid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colIsEdited1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEditsPassed1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnits As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colModifier4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colModifier1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPlaceOfService1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEditStatus1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBalance As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colModifier3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colModifier2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance1AmountPaid As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' HistorysView and EditsView are two more independent views; a GridColumn object sits in only
    ''' one view's Columns collection, so each column field below belongs to just one of the views.
    ''' </summary>
    Friend WithEvents HistorysView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents EditsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colActivityDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEMCReceiver As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserCode1 As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' colEntryNumber1 and colClaimNumber1 differ from colEntryNumber and colClaimNumber only so
    ''' the class can hold both variables; check each column's FieldName and owning view before
    ''' moving or reusing one.
    ''' </summary>
    Friend WithEvents colEntryNumber1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInterchange As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClaimNumber1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMessage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSource As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSeverity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colReference As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colActivityType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHistRef As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' Repository items are editor templates that a grid column or bar edit item points to through
    ''' ColumnEdit or Edit; one template can serve many columns, and a change to its settings shows
    ''' in all of them.
    ''' </summary>
    Friend WithEvents cbBillingMethod As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    ''' <summary>
    ''' A RepositoryItemLookUpEdit lists rows from its DataSource, stores the chosen row's
    ''' ValueMember in the cell and shows its DisplayMember; a cell value with no match in the list
    ''' shows as blank or NullText, not as the raw value.
    ''' </summary>
    Friend WithEvents lbReceiverList As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    ''' <summary>
    ''' A pick-list BindingSource can act as a lookup editor's DataSource; while that list is empty,
    ''' every cell using such a lookup shows no display text, even though the underlying value is
    ''' still there.
    ''' </summary>
    Friend WithEvents ReceiverPickListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents lbProviderList As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents ProviderPickListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents lbClaimStatusList As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents ClaimStatusPickListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents lbPoSList As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents PoSPickListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents lbFacilityList As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents FacilityPickListBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' ckSend draws the cell as a check box; a click changes the value in the in-place editor, and
    ''' that value reaches the row object only once the view posts the edit.
    ''' </summary>
    Friend WithEvents ckSend As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents ckPrimaryNotDone As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents ckSecondaryNotDone As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents colServiceFrom As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarSubItem1 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents BarSubItem2 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btPrimaryReady As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btPrimaryNotDone As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btSecondaryReady As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btSecondaryNotDone As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarSubItem3 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btAllReady As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btAllNotDone As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' An ImageCollection holds images by position, and image combo items refer to images by index;
    ''' inserting a new image at position 0 makes an item set to index 1 show what index 0 showed
    ''' before, so reorder images with care.
    ''' </summary>
    Friend WithEvents ImageCollection1 As DevExpress.Utils.ImageCollection
    ''' <summary>
    ''' A RepositoryItemImageComboBox matches the cell value to one of its items and shows that
    ''' item's image and description; cbEditStatus and cbServiceEditStatus are separate templates,
    ''' so each can map the same value to a different picture.
    ''' </summary>
    Friend WithEvents cbEditStatus As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents btClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ImageCollection2 As DevExpress.Utils.ImageCollection
    Friend WithEvents cbServiceEditStatus As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents mnuSendClaims As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btSendAllClaims As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents lbReceiver As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    ''' <summary>
    ''' A BarListItem shows one link per string in its Strings collection and raises ListItemClick
    ''' with the index of the chosen string; listReceivers, listVReceivers, listStatusReceivers and
    ''' listEligibilityReceivers each keep their own Strings, so an index from one list has no
    ''' meaning in another.
    ''' </summary>
    Friend WithEvents listReceivers As DevExpress.XtraBars.BarListItem
    ''' <summary>
    ''' A BarStaticItem shows its Caption as text on the bar and holds no value to edit; btLabel and
    ''' tbFilter are both of this type.
    ''' </summary>
    Friend WithEvents btLabel As DevExpress.XtraBars.BarStaticItem
    ''' <summary>
    ''' A BarEditItem places an editor on a bar; the chosen value lives in the item's EditValue, not
    ''' in the repository item, so cbPriStatus, cbSecStatus and cbAllStatus each hold their own
    ''' value even if they shared one editor template.
    ''' </summary>
    Friend WithEvents cbPriStatus As DevExpress.XtraBars.BarEditItem
    Friend WithEvents lbPriStatus As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents cbSecStatus As DevExpress.XtraBars.BarEditItem
    Friend WithEvents lbSecStatus As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents cbAllStatus As DevExpress.XtraBars.BarEditItem
    Friend WithEvents lbAllStatus As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents mnuValidate As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btValidateAllReceivers As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents listVReceivers As DevExpress.XtraBars.BarListItem
    Friend WithEvents lbBillingMethod As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents BillingMethodPickListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents tbFilter As DevExpress.XtraBars.BarStaticItem
    ''' <summary>
    ''' A RepositoryItemHyperLinkEdit draws the cell as link text and raises OpenLink when the link
    ''' is activated; setting Handled in that event's arguments stops the editor from starting the
    ''' link value as a process.
    ''' </summary>
    Friend WithEvents leReference As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents lbHistoryActivityType As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents HistoryActivityTypeBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents leHistRef As DevExpress.XtraEditors.Repository.RepositoryItemHyperLinkEdit
    Friend WithEvents btSelectAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuStatusRequests As DevExpress.XtraBars.BarSubItem
    Friend WithEvents listStatusReceivers As DevExpress.XtraBars.BarListItem
    Friend WithEvents mnuEligibility As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btSendAllEligibility As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents listEligibilityReceivers As DevExpress.XtraBars.BarListItem
    Friend WithEvents BarSubItem4 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents btPrintEdits As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' tbGeneralText is a plain text editor template; like the other repository items, one instance
    ''' can back columns in several views at once.
    ''' </summary>
    Friend WithEvents tbGeneralText As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents colActiveReceiver As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' Diagnosis columns come in numbered sets up to 12, for codes, for plain diagnosis values, for
    ''' descriptions and for the _POA columns; names mix styles, such as colDiagnosisCode5 and
    ''' colDiagnosis_Code5, and these are distinct variables.
    ''' </summary>
    Friend WithEvents colDiagnosisCode5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode8 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode9 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode10 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode11 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosisCode12 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis8 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis9 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis10 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis11 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis12 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAcceptAssignment1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAcceptAssignment2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAcceptAssignment3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGuarantorPaid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance1Paid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance2Paid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance3Paid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGuarantorResponsible As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance1Responsible As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance2Responsible As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsurance3Responsible As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttorneyPaid As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' Underscored names such as colPrincipal_Procedure and colCopayment_Required are ordinary
    ''' Visual Basic identifiers; an underscore inside a name is part of it, while a line
    ''' continuation needs a space before a trailing underscore.
    ''' </summary>
    Friend WithEvents colPrincipal_Procedure As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttorneyResponsible As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCopayment_Required As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCopayment_Paid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrimary_UB_Not_Covered As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSecondary_UB_Not_Covered As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTertiary_UB_Not_Covered As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDateofFirstStatement As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDateofSecondStatement As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDateofLastStatement As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVisitNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVisitTotalinSeries As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMinutes As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttorneyAmountPaid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAllowedAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnappliedAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCopayment_Expected_Amount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCopayment_Amount_Paid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNDCUnitPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNDCUnitCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPurchSvcAmt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDepositID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStatementNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQuantity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInsuranceCategory As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTypeofService As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVisitSeriesID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentationType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentation As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProcedureDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis1Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis2Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis3Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis4Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_5_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_6_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_7_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_8_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_9_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_10_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_11_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_12_Description As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code7 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code8 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code9 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code10 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code11 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code12 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code1_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code2_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code3_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code4_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code5_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code6_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code7_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code8_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code9_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code10_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code11_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDiagnosis_Code12_POA As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNDCCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNDCUnitMeasurement As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNDCPrescriptionNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNDCRefIDQualifier As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClaimRejectionCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCopay_Status_Code As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQuantity_Qualifier As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrimary_RunID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSecondary_RunID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTertiary_RunID As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' colUB04_Box49 and colImmunizationBatchNumber are the last grid columns declared; a new
    ''' column field added here shows only after it joins a view's Columns collection and has its
    ''' FieldName set.
    ''' </summary>
    Friend WithEvents colUB04_Box49 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colImmunizationBatchNumber As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' mClaimList is typed as Claims and, like every reference field, is Nothing until assigned, so
    ''' any code that reads it must run after that assignment.
    ''' </summary>
    Private mClaimList As Claims
    ''' <summary>
    ''' An ArrayList stores its items as Object, so each read needs a cast to the item type, and an
    ''' item of the wrong type fails only at run time, at that cast.
    ''' </summary>
    Private mClaimsClickViewList As ArrayList
    ''' <summary>
    ''' imagecoll is an ImageCollection held apart from ImageCollection1 and ImageCollection2; being
    ''' Private and not WithEvents, no Handles clause can bind to its events.
    ''' </summary>
    Private imagecoll As DevExpress.Utils.ImageCollection
    ''' <summary>
    ''' mClaimStatusList is its own ClaimStatusPickList reference, distinct from
    ''' ClaimStatusPickListBindingSource; assigning this field does not change what the binding
    ''' source holds.
    ''' </summary>
    Private mClaimStatusList As ClaimStatusPickList
    ''' <summary>
    ''' Three separate flags, rather than one, let the ServicesView, HistorysView and EditsView
    ''' layouts each be tracked alone; all three start False, as Visual Basic Boolean fields do.
    ''' </summary>
    Private SaveServicesLayout As Boolean
    Private SaveHistorysLayout As Boolean
    Private SaveEditsLayout As Boolean
    ''' <summary>
    ''' mOldCursor holds a Cursor reference and starts as Nothing; it is not linked to the form's
    ''' Cursor property, so the form's cursor stays the same until something assigns it.
    ''' </summary>
    Private mOldCursor As Cursor
    ''' <summary>
    ''' mReceiverList is a ReceiverPickList reference, Nothing until assigned, and separate from
    ''' ReceiverPickListBindingSource and from the Strings of the receiver list items above.
    ''' </summary>
    Private mReceiverList As ReceiverPickList

    'Field used to implement filters.
    Private mFilters As CMLibrary.GridFilters

End Class
