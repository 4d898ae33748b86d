-- Stand-in for the practice database of the PMS (SQL Server): the tables that 005_LORVOMEX,
-- 016_CMLibrary and 021_HL7DataLayerSqlServerDL read and write through SqlClient, with the
-- columns their SQL and their readers name (types from the readers: GetByte = tinyint,
-- GetFloat = real, GetDecimal = money). Applied to every database file when it is created, so
-- CustomerData and PMS$ (named in three-part names) have these tables too. Text columns get
-- COLLATE NOCASE when applied, as T-SQL compares text without regard to case.

-- Login.vb, PickLists.vb, LORVOMEX.vb, TakeBackCodePickList.vb, DeductibleCodePickList.vb
CREATE TABLE WelnenixSystem (WelnenixUserPwd varbinary(256));
CREATE TABLE pmslicenses (licenseid varchar(50));
CREATE TABLE seModelDocs (sd_letterSendTo varchar(100));
CREATE TABLE pmPartners (p_Auto_Key varchar(20), p_lname varchar(50), p_fname varchar(50), p_initial varchar(5));
CREATE TABLE Reversal (ReversalCode varchar(20), Description varchar(100));
CREATE TABLE ben (code_number varchar(20), type_of_ben varchar(50));

-- Payers.vb, PayerEligibilityS.vb, Posting.Acknowledgements.vb
CREATE TABLE Insurance (InsuranceCode varchar(20), InsuranceName varchar(60), AddressName varchar(60), Code varchar(20), Address varchar(20));
CREATE TABLE InsuranceAddress (InsuranceCode varchar(20), AddressLine1 varchar(60), AddressLine2 varchar(60), City varchar(40), State varchar(2), Zip varchar(10), Phone varchar(20));
CREATE TABLE InsurancePayerCommunication (InsuranceCode varchar(20), PayerTypeCode varchar(10), PayerCommunication varchar(50), UsersRule varchar(50),
  UseMCD bit, UseCCI bit, UseCommon bit, UseCustom bit, ValidateProcs bit, ValidateDiags bit, UseGlobals bit);
CREATE TABLE Address (AddressName varchar(60));
CREATE TABLE PayerCommunication (AddressName varchar(60), PayerTypeCode varchar(10), PayerCommunication varchar(50));

-- Edit.PayerEdit.vb (PMS$.dbo.payers), PIN.vb ([CustomerData].[dbo].[Payer_Address])
CREATE TABLE payers (PayerID varchar(20), PAYERNAME varchar(60));
CREATE TABLE Payer_Address (Addresscode varchar(20), Insurancecode varchar(20), Insurer_ID varchar(30), IDQualifier varchar(5));
CREATE TABLE Insurers (insurancecode varchar(20), Insurancename varchar(60));
CREATE TABLE PracticeAddresses (addresscode varchar(20), addressName varchar(60));

-- ReferringProviders.vb
CREATE TABLE referring_provider (rp_id INTEGER PRIMARY KEY, name varchar(60), last_name varchar(40), first_name varchar(40), middle_name varchar(40),
  suffix varchar(10), title varchar(20), degree varchar(20), address1 varchar(60), address2 varchar(60), city varchar(40), state varchar(2), zip varchar(10),
  phone varchar(20), phone2 varchar(20), fax varchar(20), notes text, group_id int, referralsource_id int, number_to_fax varchar(20),
  number_to_print varchar(20), NPI varchar(10), insurercode varchar(20), PIN varchar(30), GroupPIN varchar(30), ID varchar(30), taxonomy varchar(10),
  taxonomy1 varchar(10), taxonomy2 varchar(10), username varchar(30), license_state varchar(2), effective_date datetime, isinsurer bit, sex varchar(1),
  role varchar(20), uid1 binary(8), enteredby varchar(30), status varchar(10), email varchar(60), developer varchar(30));

-- SmartScreens.vb (and the procedure sp_InsertScreenFields)
CREATE TABLE Screens (ScreenID int);
CREATE TABLE ScreenFields (ScreenID int, FieldID int, TableType int, SortOrder int, Name varchar(50), Type int, Length int, Valid varchar(255), Prompt varchar(100));

-- Claim.vb, ClaimServices.vb, ClaimServiceDetails.vb
CREATE TABLE tblBillings (uniqBillingNumber int, uniqMasterBillNum int, LogDate datetime, chrTranRecType char(1), chrChartNum varchar(20),
  chrLastName varchar(40), chrFirstName varchar(40), MiddleInitial varchar(5), BillPatient tinyint, BillPrimary tinyint, BillSecondary tinyint,
  BillTertiary tinyint, ForcePrintPrimary tinyint, ForcePrintSecondar tinyint, ForcePrintTertiary tinyint, PartialPrimPayment tinyint,
  PartialSecPayment tinyint, PartialTerPayment tinyint, PrimInsPayment tinyint, SecInsPayment tinyint, TertInsPayment tinyint,
  PrimaryCode varchar(20), SecondaryCode varchar(20), TertiaryCode varchar(20), PrimaryType int, SecondaryType int, TertiaryType int,
  chrTransProvider varchar(20), chrTranFacility varchar(20), chrTranPOS varchar(5), DiagnosisCodeSet varchar(10), EMCReceiver1 varchar(20),
  EMCReceiver2 varchar(20), Charges money, Copay money, Payments money, Total money);
CREATE TABLE tblBill_Details (uniqBilLDetailsNumber int, uniqBillingNumber int, dtmDateFrom datetime);
CREATE TABLE tblNumbers (uniqBillingNumber int);
CREATE TABLE tblInsurance_Codes (InsuranceCode varchar(20), InsuranceType int);
CREATE TABLE tblInsCo_MaxTx (InsuranceType int, MaxTx int);
CREATE TABLE vw_OBTreeHeader (ClaimServiceNumber int, OwnerID int);
CREATE TABLE vw_OBTreeDetails (ClaimServiceNumber int, DetailNumber int, TransactionCode varchar(20), CPTCode varchar(10), DateFrom datetime,
  Modifier1 varchar(2), Modifier2 varchar(2), Modifier3 varchar(2), Modifier4 varchar(2),
  Diagnosis1 varchar(10), Diagnosis2 varchar(10), Diagnosis3 varchar(10), Diagnosis4 varchar(10), Units real, Amount money);

-- Posting.vb, Posting.FindServices.vb, Posting.ClaimItems.vb, Posting.RemitIdentification.vb, Posting.Acknowledgements.vb
CREATE TABLE Claim (ClaimID varchar(20), AppointmentID int, ClaimNumber varchar(20), ClaimTranNo varchar(20), BatchNumber int, Status varchar(5), Processed bit);
CREATE TABLE Appointment (AppointmentID int, ChartID int);
CREATE TABLE Chart (ChartID int, ChartNumber varchar(20), dmgName varchar(60));
CREATE TABLE ClaimLink (ClaimLinkID int, ClaimID varchar(20), InsurerID int, PolicyNumber varchar(30), GroupName varchar(60), GroupNumber varchar(30),
  ResponsibilityStatus varchar(30));
CREATE TABLE Insurer (InsurerID int, Code varchar(20), Name varchar(60), InsurerNumber int, InsurerReference varchar(20));
CREATE TABLE PatientReceivables (Id int, ClaimId int, CaseNumber int, PatientId varchar(20), PatientLastName varchar(40), Date datetime, Code varchar(20),
  LineItemCode varchar(20), DoctorCode varchar(20), Mod1 varchar(2), Mod2 varchar(2), Mod3 varchar(2), Mod4 varchar(2), Units real, Amount money,
  InsurerId varchar(20), Insurer2Id varchar(20), Insurer3Id varchar(20), InsurerLookupCode varchar(20), Insurer1LookupCode varchar(20),
  Insurer2LookupCode varchar(20), Insurer3LookupCode varchar(20));
CREATE TABLE PatientReceivablePayments (AppliedTo int, CaseNumber int, FromType int, Amount money);
CREATE TABLE ChartRecrPayers (InsurerId varchar(20), InsuranceClassCode varchar(20), Class varchar(5), Priority varchar(1));
CREATE TABLE InsurerServiceCodes (InsuranceCode varchar(20), InsuranceProgram varchar(20), InsuranceClass varchar(20));
CREATE TABLE PracticeInsuranceCodes (InsuranceCode varchar(20), InsuranceIDCode varchar(30), BillingID int);
CREATE TABLE ReceiverInsuranceCodes (InsuranceCode varchar(20), MedicaidCode varchar(30), BillingID int);
CREATE TABLE InsuranceCoverage (PK int, Insurer varchar(20), Patient varchar(20), MyPriority int);
CREATE TABLE InsuranceCoverage_Experian (PolicyPK int, InsuredID varchar(30));
CREATE TABLE InsuredIDLookup_A (Code varchar(30), LookupCode varchar(30));
CREATE TABLE Visit (VisitId int, CaseId int, PolicyPK int, Patient varchar(20), ServiceBeginDate varchar(10), VoucherDate datetime,
  Diagnosis1 varchar(10), Diagnosis2 varchar(10), Diagnosis3 varchar(10), Diagnosis4 varchar(10), Diagnosis5 varchar(10), Diagnosis6 varchar(10),
  Diagnosis7 varchar(10), Diagnosis8 varchar(10), Diagnosis9 varchar(10), Diagnosis10 varchar(10), Diagnosis11 varchar(10), Diagnosis12 varchar(10),
  Note varchar(255));
CREATE TABLE Patient (ChartNumber varchar(20), PatientName varchar(60), idxPatientPlants int, LastName varchar(40), FirstName varchar(40));
CREATE TABLE Transmission (ID int, Status varchar(5));
CREATE TABLE TransmissionBatch (Transmission int, BatchNumber int);

-- Posting.EligibilityTransactions.vb, EVHandler.vb
CREATE TABLE INSCO (INSCONAME varchar(60), INSCODATAPAYERID varchar(20), INMFGBILLNAME varchar(60), INSMEDICAREID varchar(20));
CREATE TABLE appointments (ApptID int, PatientID varchar(20));
CREATE TABLE EVTransactions (TransID int, [Transaction] varchar(10), TransactionType varchar(30), TransactionData text, MakeDate datetime,
  MakeUserID varchar(30), ApptID int, PatientID varchar(20), InsuranceCode varchar(20), TransactionDate datetime, TransStatus int,
  TransStatusMsg varchar(255), CheckDate datetime, CheckID int, CommID int, ModifiedDate datetime, ModifiedUserID varchar(30), InsCoID varchar(20),
  ApptIDCalc int, CaseID int);
CREATE TABLE Appt (ApptID int, ChartNumber varchar(20), CaseNumber int, Provider varchar(20), InsuranceCarrier1 varchar(20));
CREATE TABLE Guarantors (GuarantorID int, Chart_AM varchar(20), Case_AM varchar(10), Provider_AM varchar(20), Insurance_AM varchar(20),
  Insurance2_AM varchar(20), Insurance3_AM varchar(20));
CREATE TABLE guadetail (GuarantorID int, statdate datetime);

-- PostingRem.vb
CREATE TABLE Policy (RecordNumber int, PatientNumber int, PolicyNumberForPatient varchar(30), ChartNumber int, InsuredsPatientRecordNumber int,
  InsurerIDForPatient varchar(30), CreationDate datetime);
CREATE TABLE Scases (CaseNumber int, CaseStatus varchar(1));
CREATE TABLE PatientDemographics (RecordNumber int, PatientNumber int, LastName varchar(40), FirstName varchar(40), PrimaryInsCoPayable varchar(30),
  SecondaryInsCoPayable varchar(30), TertiaryInsCoPayable varchar(30));
CREATE TABLE Assignments (ReferringDoctorNumber varchar(30), asn_Name varchar(60));
CREATE TABLE InsurerReference (ReferringDoctorNumber int, ReferringDoctorReference varchar(30));

-- ClaimDataRunner.vb, ClaimEditRunner.vb
CREATE TABLE [Case] (CaseId int, CaseCode int, ProviderName varchar(60), ProviderNPI varchar(10),
  AssignSigStatus int, AssignSigDate varchar(10), ReleaseSigStatus int, ReleaseSigDate varchar(10),
  PhysSigStatus int, PhysSigDate varchar(10), PhysReleaseStatus int, PhysReleaseDate varchar(10),
  GroupNumber money, OtherGroupNumber money, EmploymentDate datetime, OrthoDate1 datetime, OrthoDate2 datetime, OrthoWorkEmployer varchar(60),
  TypeOfStructureNumber money, AccidentInsuranceState money);
CREATE TABLE History (VisitId int, DateTimeCreated datetime);
CREATE TABLE PlanIdentifier (IdentifierCode varchar(10), Active bit);
CREATE TABLE PracticeCodes (ICD9 varchar(10), ICD10 varchar(10), code varchar(10), fromDate datetime);
CREATE TABLE Globals (ProcCode varchar(10), M1 varchar(2), M2 varchar(2), M3 varchar(2), M4 varchar(2), ServiceDate datetime, ServiceID int, ChartNumber varchar(20));

-- Utilities.vb
CREATE TABLE Account (InvoiceNumber varchar(20));
CREATE TABLE Charge (TransCode varchar(20), HCPCS varchar(10));
CREATE TABLE CPT_DCS (HCPCS varchar(10), CPT varchar(10));
CREATE TABLE era_ClaimPayment (ClaimPaymentGUID varchar(40), BatchKey varchar(40), ClaimLoop int, ClaimType varchar(10), TransactionLoop int,
  GroupCode varchar(5), PaymentAmount money, AdjustmentAmount money, DateServiceEnded datetime);
CREATE TABLE era_Transaction (ClaimPaymentGUID varchar(40), ClaimLoop int, ClaimType varchar(10), TransactionLoop int, Loop1Qualifier varchar(5),
  GroupCode varchar(5), TransactionCode1 varchar(10), TransactionAmount money,
  rp1_1 varchar(5), rp1_2 money, rp2_1 varchar(5), rp2_2 money, rp3_1 varchar(5), rp3_2 money, rp4_1 varchar(5), rp4_2 money,
  rp5_1 varchar(5), rp5_2 money, rp6_1 varchar(5), rp6_2 money, rp7_1 varchar(5), rp7_2 money, rp8_1 varchar(5), rp8_2 money);
CREATE TABLE era_ServicePayment (ClaimPaymentGUID varchar(40), BatchKey varchar(40), ClaimLoop int, ClaimType varchar(10), TransactionLoop int,
  CPTCode varchar(10), PaymentAmount money, AdjustmentAmount money, DateServiceEnded datetime, DateSeviceDateEnded datetime,
  Patient_Responsibility money, Reimbursement_Rate float, DiscountAmount money, PerDayLimit money, tax money, TI_01 money, TCIN money,
  AYL money, AU6 money, EAAMT money, EACPA money, Remark_Code_1_2 varchar(10), Remark_Code_3 varchar(5), Remark_Code_4 varchar(5),
  Remark_Code_5 varchar(5), Remark_Code_6 varchar(5));

-- 016_CMLibrary FeeScheduleSearch.vb
CREATE TABLE Locations (Location_ID varchar(20), Location_LocalityCode varchar(10), Location_CarrierCode varchar(10));
CREATE TABLE InsuranceCrossReference (InsuranceCrossReference_InsuranceIDCode varchar(20), InsuranceCrossReference_FeeTypeID varchar(20));
CREATE TABLE FeeScheduleType (FeeScheduleType_ID varchar(20), FeeScheduleType_Type varchar(30), FeeScheduleType_TypeOfFee int,
  FeeScheduleType_StartDate datetime, FeeScheduleType_EndDate datetime);
CREATE TABLE FeeScheduleDetail (FeeScheduleDetail_FeeScheduleTypeID varchar(20), FeeScheduleDetail_TransactionCode varchar(20),
  FeeScheduleDetail_BillingCode varchar(20), FeeScheduleDetail_POSCode varchar(5), FeeScheduleDetail_LocalityCode varchar(10),
  FeeScheduleDetail_CarrierCode varchar(10), FeeScheduleDetail_ModCode1 varchar(2), FeeScheduleDetail_ModCode2 varchar(2),
  FeeScheduleDetail_ModCode3 varchar(2), FeeScheduleDetail_ModCode4 varchar(2));

-- 021_HL7DataLayerSqlServerDL CSqlServer.cs, CSqlServer.2.cs (the columns of CTrigger, CMessage and
-- CMessageData; message IDs are given by the database)
CREATE TABLE HL7Trigger (ID varchar(36), CharID varchar(50), IntID int, Status int, TableType int, CreateDt datetime,
  LastProcessedDt datetime, CaseID int, ErrorMsg varchar(255), HL7MsgType int, EventType int, MergeSequence int, MergeReference varchar(50),
  UserCode varchar(20), ProviderCode varchar(20), DiagnosisCode varchar(20), ProcedureCode varchar(20), FacilityCode varchar(20), CreatedBy int);
CREATE TABLE HL7Messages (ID INTEGER PRIMARY KEY, MessageDataID varchar(36), TriggerID varchar(36), Direction int, Status int, [Connection] varchar(50),
  xFerDate datetime, xFerCount int, AptRepeatDate datetime, [Ignore] tinyint, ErrorMsg varchar(255), EvtCode int, EvtDate datetime);
CREATE TABLE HL7MessageData (ID varchar(36), CompressedMessageData text);
CREATE TABLE [Pending Transaction] ([Unique ID] uniqueidentifier, Post bit, [Transaction Status] int, [Chart Number] varchar(20), Billing int,
  Provider varchar(20), [Date From] datetime, [Transaction Code] varchar(20), [Modifier 1] varchar(2), [Modifier 2] varchar(2), [Modifier 3] varchar(2),
  [Modifier 4] varchar(2), Units float, [Procedure Order] int, [Last Name] varchar(40), [First Name] varchar(40), [Birth Date] datetime,
  [Social Security] varchar(11), Exception bit, [Created By Application] int, [HL7 Message ID] varchar(50), [Error Message] varchar(255),
  [Created Date] datetime, [Modified Date] datetime, Viewed bit, [Checksum] varchar(40),
  [Diagnosis 1] varchar(10), [Diagnosis 2] varchar(10), [Diagnosis 3] varchar(10), [Diagnosis 4] varchar(10), [Diagnosis 5] varchar(10),
  [Diagnosis 6] varchar(10), [Diagnosis 7] varchar(10), [Diagnosis 8] varchar(10), [Diagnosis 9] varchar(10), [Diagnosis 10] varchar(10),
  [Diagnosis 11] varchar(10), [Diagnosis 12] varchar(10));
-- 021 CSqlServer.2.cs: the shared database's HL7 tables. HL7Cons: the HL7 connections (CConnectionInfo kept
-- as XML in ConnectionData, with the columns they are looked up by) and each one's last activity;
-- HL7Smack: the values of a library (Provider, Facility, Procedure, Diagnosis) mapped to the EMR's;
-- HL7SmackSettings: each library's field size in the EMR and in the core products.
CREATE TABLE HL7Cons (ConnectionID INTEGER PRIMARY KEY, ConnectionName varchar(50), [Database] varchar(128), Server varchar(128),
  PracticeID varchar(50), TargetOutputPort int, UpdateDt datetime, LastActivity datetime, MessageCount int, ConnectionData text);
CREATE TABLE HL7Smack (Library varchar(20), CoreValue varchar(50), EMRValue varchar(50));
CREATE TABLE HL7SmackSettings (Library varchar(20), PracticePartnerSize int, WelnenixSize int, MedisoftSize int);
-- 021 CSqlServer.2.cs, CScheduling.cs: what the HL7 service reads of the practice: patients (Patient
-- above, with the date a patient last changed), appointments (Status an eStatus value; those a
-- repeating appointment made carry its Repeat ID), repeating appointments, and the libraries.
ALTER TABLE Patient ADD COLUMN [Date Modified] datetime;
CREATE TABLE [Scheduled Appointment] ([Appointment ID] int, [Chart Number] varchar(20), [Case ID] int, [Start Time] datetime, Status int,
  [Repeat ID] int);
CREATE TABLE [Repeating Appointment] ([Repeat ID] int, [Chart Number] varchar(20), [Start Date] datetime, [End Date] datetime,
  Frequency varchar(20), Interval int, [Date Modified] datetime);
CREATE TABLE Provider (Code varchar(20), [First Name] varchar(40), [Middle Name] varchar(40), [Last Name] varchar(40));
CREATE TABLE [Procedure Code] (Code varchar(20), Description varchar(100));
CREATE TABLE [Diagnosis Code] (Code varchar(20), Description varchar(100));
CREATE TABLE Facility (Code varchar(20), Name varchar(60), Status varchar(10), [Address 1] varchar(60), [Address 2] varchar(60),
  City varchar(40), State varchar(2), Zip varchar(10), Phone varchar(20), [Alt Phone] varchar(20), Fax varchar(20), Email varchar(60),
  [Contact First Name] varchar(40), [Contact Last Name] varchar(40), [Contact Middle Initial] varchar(5), NPI varchar(10), Type int);

-- 012_BelriBexEdi RulesManager.cs: what the rul_* procedures of procedures.sql read (columns as the callers read them)
CREATE TABLE rul_IDSet (ID INTEGER PRIMARY KEY, [ID Type] int, Code varchar(30), [Insurance Code] varchar(20), [Ins Category] varchar(20),
  [Facility Code] varchar(20), [Provider Code] varchar(20), NPI varchar(10), [Taxonomy Code] varchar(10), [Tax ID] varchar(10), SSN varchar(11));
CREATE TABLE rul_Address (OwnerCode varchar(20), AddressType varchar(20), Name varchar(60), Last_Name varchar(40), First_Name varchar(40),
  Middle_Name varchar(40), Address_1 varchar(60), Address_2 varchar(60), City varchar(40), State varchar(2), Zip varchar(10), Entity_Type int);

-- 002_MS17: the posting codes (PostingCodePickList); the claims of the claims editor with their
-- service lines, history and edits; the editor's pick lists (ListName Receiver, Provider,
-- ClaimStatus, BillingMethod or Facility).
CREATE TABLE post_text (code varchar(10), short varchar(10), text varchar(60));
CREATE TABLE MS17Claim ([ClaimNumber] varchar(60), [ChartNumber] varchar(60), [CaseNumber] varchar(60), [FullName] varchar(60), [EditStatus] varchar(60), [ProviderFK] varchar(60), [FacilityFK] varchar(60), [InsuranceCarrier1] varchar(60), [ClaimStatus1] varchar(60), [PrimaryBillingMethod] varchar(60), [BatchNumber1] varchar(60), [PrimaryBillingDate] varchar(60), [InsuranceCarrier2] varchar(60), [ClaimStatus2] varchar(60), [SecondaryBillingMethod] varchar(60), [BatchNumber2] varchar(60), [SecondaryBillingDate] varchar(60), [EMCReceiver2] varchar(60), [DiagnosisCode1] varchar(60), [DiagnosisCode2] varchar(60), [DiagnosisCode3] varchar(60), [DiagnosisCode4] varchar(60), [InsuranceCarrier3] varchar(60), [ClaimStatus3] varchar(60), [TertiaryBillingMethod] varchar(60), [BatchNumber3] varchar(60), [TertiaryBillingDate] varchar(60), [DateCreated] varchar(60), [ServiceFrom] varchar(60), [TertiarySubmissionCount] varchar(60), [IsEdited] varchar(60), [ActiveReceiver] varchar(60), [Indicator1] varchar(60), [BillingCode] varchar(60), [EMCReceiver1] varchar(60), [EMCReceiver3] varchar(60), [EditsPassed] varchar(60), [PrimarySubmissionCount] varchar(60), [DateModified] varchar(60), [UserCode] varchar(60), [FrequencyType] varchar(60), [FirstName] varchar(60), [InitialBillingDate3] varchar(60), [InitialBillingDate2] varchar(60), [InitialBillingDate1] varchar(60), [PlaceOfService] varchar(60), [MiddleInitial] varchar(60), [SecondarySubmissionCount] varchar(60), [LastName] varchar(60), [Comment] varchar(60), [DiagnosisCode5] varchar(60), [DiagnosisCode6] varchar(60), [DiagnosisCode7] varchar(60), [DiagnosisCode8] varchar(60), [DiagnosisCode9] varchar(60), [DiagnosisCode10] varchar(60), [DiagnosisCode11] varchar(60), [DiagnosisCode12] varchar(60));
CREATE TABLE MS17ClaimService ([ClaimNumber] varchar(60), [EditStatus] varchar(60), [DateFrom] varchar(60), [DateTo] varchar(60), [ProcedureCode] varchar(60), [Modifier1] varchar(60), [Modifier2] varchar(60), [Modifier3] varchar(60), [Modifier4] varchar(60), [Units] varchar(60), [Amount] varchar(60), [Diagnosis1] varchar(60), [Diagnosis2] varchar(60), [Diagnosis3] varchar(60), [Diagnosis4] varchar(60), [AttendingProviderID] varchar(60), [PlaceOfService] varchar(60), [NDCCode] varchar(60), [ProcedureDescription] varchar(60), [EntryNumber] varchar(60), [Insurance1AmountPaid] varchar(60), [Insurance2AmountPaid] varchar(60), [Insurance3AmountPaid] varchar(60), [AdjustmentAmount] varchar(60), [GuarantorAmountPaid] varchar(60), [Balance] varchar(60), [BilledtoInsurance1] varchar(60), [BilledtoInsurance2] varchar(60), [BilledtoInsurance3] varchar(60), [IsEdited] varchar(60), [EditsPassed] varchar(60), [Diagnosis6] varchar(60), [Diagnosis5] varchar(60), [Diagnosis9] varchar(60), [Diagnosis10] varchar(60), [Diagnosis11] varchar(60), [Diagnosis12] varchar(60), [Indicator] varchar(60), [Indicator2] varchar(60), [Indicator3] varchar(60), [PaidIndicatorGuarantor] varchar(60), [PaidIndicatorInsurer1] varchar(60), [PaidIndicatorInsurer2] varchar(60), [PaidIndicatorInsurer3] varchar(60), [ResponsibleIndicatorGuarantor] varchar(60), [ResponsibleIndicatorInsurer1] varchar(60), [ResponsibleIndicatorInsurer2] varchar(60), [ResponsibleIndicatorInsurer3] varchar(60), [AttorneyPaid] varchar(60), [Principal_Procedure] varchar(60), [AttorneyResponsible] varchar(60), [CopaymentRequired] varchar(60), [CopaymentPaid] varchar(60), [PrimaryUBNotCovered] varchar(60), [SecondaryUBNotCovered] varchar(60), [TertiaryUBNotCovered] varchar(60), [DateofFirstStatement] varchar(60), [DateofSecondStatement] varchar(60), [DateofLastStatement] varchar(60), [VisitNumber] varchar(60), [VisitTotalinSeries] varchar(60), [Minutes] varchar(60), [AttorneyAmountPaid] varchar(60), [AllowedAmount] varchar(60), [UnappliedAmount] varchar(60), [CopymentExpectedAmount] varchar(60), [CopayAmountPaid] varchar(60), [NDCUnitPrice] varchar(60), [NDCUnitCount] varchar(60), [PurchSvcAmt] varchar(60), [DepositID] varchar(60), [StatementNumber] varchar(60), [Quantity] varchar(60), [DocumentNumber] varchar(60), [Description] varchar(60), [InsuranceCategory] varchar(60), [TypeofService] varchar(60), [VisitSeriesID] varchar(60), [DocumentationType] varchar(60), [Documentation] varchar(60), [Diagnosis1Description] varchar(60), [Diagnosis2Description] varchar(60), [Diagnosis3Description] varchar(60), [Diagnosis4Description] varchar(60), [Diagnosis5Description] varchar(60), [Diagnosis6Description] varchar(60), [Diagnosis7Description] varchar(60), [Diagnosis8Description] varchar(60), [Diagnosis9Description] varchar(60), [Diagnosis10Description] varchar(60), [Diagnosis11Description] varchar(60), [Diagnosis12Description] varchar(60), [Diagnosis7] varchar(60), [Diagnosis8] varchar(60), [Diagnosis1POA] varchar(60), [Diagnosis2POA] varchar(60), [Diagnosis3POA] varchar(60), [Diagnosis4POA] varchar(60), [Diagnosis5POA] varchar(60), [Diagnosis6POA] varchar(60), [Diagnosis7POA] varchar(60), [Diagnosis8POA] varchar(60), [Diagnosis9POA] varchar(60), [Diagnosis10POA] varchar(60), [Diagnosis11POA] varchar(60), [Diagnosis12POA] varchar(60), [NDCUnitMeasurement] varchar(60), [NDCPrescriptionNumber] varchar(60), [NDCRefIDQualifier] varchar(60), [ClaimRejectionCode] varchar(60), [CopayStatusCode] varchar(60), [QuantityQualifier] varchar(60), [PrimaryRunID] varchar(60), [SecondaryRunID] varchar(60), [TertiaryRunID] varchar(60), [UB04Box49] varchar(60), [ImmunizationBatchNumber] varchar(60));
CREATE TABLE MS17ClaimHistory ([ActivityDate] varchar(60), [EMCReceiver] varchar(60), [Group] varchar(60), [UserCode] varchar(60), [EntryNumber] varchar(60), [Interchange] varchar(60), [ClaimNumber] varchar(60), [ActivityType] varchar(60), [HistoryReference] varchar(60));
CREATE TABLE MS17ClaimEdit ([ClaimNumber] varchar(60), [Message] varchar(60), [Source] varchar(60), [Severity] varchar(60), [Reference] varchar(60));
CREATE TABLE MS17PickList (ListName varchar(20), PickListID varchar(20), PickListName varchar(60));

-- 005 CustomSelect.vb (ClaimDataRunner.GetClaimReferences)
CREATE TABLE PlanIdentifierValue (IdentifierCode varchar(10), Qualifier varchar(2), PayerQualifier varchar(2), Patient varchar(20), CaseId int,
  EffectiveDate datetime, EndDate datetime, IdentifierValue varchar(30));
CREATE TABLE CaseLineCode (CaseId int, LineSequence int, CodeType varchar(1), CodeValue int);
CREATE TABLE CaseProviderLicense (CaseId int, RoleCode varchar(3), Sequence int, LicenseNumber int);

-- 012_BelriBexEdi Edi271DataAccess.cs SelectEdiCodeDescriptions (edi_SelectEdiCodeDescriptions): the X12 code
-- descriptions the 271 formatters (EligibilityDetailFormatter and its parts) look up, by the code lists they name.
CREATE TABLE EdiCodeDescriptions (CodeListID int, Code varchar(10), Description varchar(100));
-- list 2: TA1 interchange note codes (TA105)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (2, '000', 'No error'),
  (2, '001', 'The Interchange Control Number in the Header and Trailer Do Not Match'),
  (2, '002', 'This Standard as Noted in the Control Standards Identifier is Not Supported'),
  (2, '003', 'This Version of the Controls is Not Supported'),
  (2, '004', 'The Segment Terminator is Invalid'),
  (2, '005', 'Invalid Interchange ID Qualifier for Sender'),
  (2, '006', 'Invalid Interchange Sender ID'),
  (2, '007', 'Invalid Interchange ID Qualifier for Receiver'),
  (2, '008', 'Invalid Interchange Receiver ID'),
  (2, '009', 'Unknown Interchange Receiver ID'),
  (2, '010', 'Invalid Authorization Information Qualifier Value'),
  (2, '011', 'Invalid Authorization Information Value'),
  (2, '012', 'Invalid Security Information Qualifier Value'),
  (2, '013', 'Invalid Security Information Value'),
  (2, '014', 'Invalid Interchange Date Value'),
  (2, '015', 'Invalid Interchange Time Value'),
  (2, '016', 'Invalid Interchange Standards Identifier Value'),
  (2, '017', 'Invalid Interchange Version ID Value'),
  (2, '018', 'Invalid Interchange Control Number Value'),
  (2, '019', 'Invalid Acknowledgment Requested Value'),
  (2, '020', 'Invalid Test Indicator Value'),
  (2, '021', 'Invalid Number of Included Groups Value'),
  (2, '022', 'Invalid Control Structure'),
  (2, '023', 'Improper (Premature) End-of-File (Transmission)'),
  (2, '024', 'Invalid Interchange Content (e.g., Invalid GS Segment)'),
  (2, '025', 'Duplicate Interchange Control Number'),
  (2, '026', 'Invalid Data Element Separator'),
  (2, '027', 'Invalid Component Element Separator');
-- list 3: AAA reject reason codes (AAA03)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (3, '04', 'Authorized Quantity Exceeded'),
  (3, '15', 'Required Application Data Missing'),
  (3, '33', 'Input Errors'),
  (3, '35', 'Out of Network'),
  (3, '41', 'Authorization/Access Restrictions'),
  (3, '42', 'Unable to Respond at Current Time'),
  (3, '43', 'Invalid/Missing Provider Identification'),
  (3, '44', 'Invalid/Missing Provider Name'),
  (3, '45', 'Invalid/Missing Provider Specialty'),
  (3, '46', 'Invalid/Missing Provider Phone Number'),
  (3, '47', 'Invalid/Missing Provider State'),
  (3, '48', 'Invalid/Missing Referring Provider Identification Number'),
  (3, '49', 'Provider is Not Primary Care Physician'),
  (3, '50', 'Provider Ineligible for Inquiries'),
  (3, '51', 'Provider Not on File'),
  (3, '52', 'Service Dates Not Within Provider Plan Enrollment'),
  (3, '53', 'Inquired Benefit Inconsistent with Provider Type'),
  (3, '54', 'Inappropriate Product/Service ID Qualifier'),
  (3, '55', 'Inappropriate Product/Service ID'),
  (3, '56', 'Inappropriate Date'),
  (3, '57', 'Invalid/Missing Date(s) of Service'),
  (3, '58', 'Invalid/Missing Date-of-Birth'),
  (3, '60', 'Date of Birth Follows Date(s) of Service'),
  (3, '61', 'Date of Death Precedes Date(s) of Service'),
  (3, '62', 'Date of Service Not Within Allowable Inquiry Period'),
  (3, '63', 'Date of Service in Future'),
  (3, '64', 'Invalid/Missing Patient ID'),
  (3, '65', 'Invalid/Missing Patient Name'),
  (3, '66', 'Invalid/Missing Patient Gender Code'),
  (3, '67', 'Patient Not Found'),
  (3, '68', 'Duplicate Patient ID Number'),
  (3, '69', 'Inconsistent with Patient''s Age'),
  (3, '70', 'Inconsistent with Patient''s Gender'),
  (3, '71', 'Patient Birth Date Does Not Match That for the Patient on the Database'),
  (3, '72', 'Invalid/Missing Subscriber/Insured ID'),
  (3, '73', 'Invalid/Missing Subscriber/Insured Name'),
  (3, '74', 'Invalid/Missing Subscriber/Insured Gender Code'),
  (3, '75', 'Subscriber/Insured Not Found'),
  (3, '76', 'Duplicate Subscriber/Insured ID Number'),
  (3, '77', 'Subscriber Found, Patient Not Found'),
  (3, '78', 'Subscriber/Insured Not in Group/Plan Identified'),
  (3, '79', 'Invalid Participant Identification'),
  (3, '80', 'No Response received - Transaction Terminated'),
  (3, '97', 'Invalid or Missing Provider Address'),
  (3, 'T4', 'Payer Name or Identifier Missing');
-- list 4: AAA follow-up action codes (AAA04)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (4, 'C', 'Please Correct and Resubmit'),
  (4, 'N', 'Resubmission Not Allowed'),
  (4, 'P', 'Please Resubmit Original Transaction'),
  (4, 'R', 'Resubmission Allowed'),
  (4, 'S', 'Do Not Resubmit; Inquiry Initiated to a Third Party'),
  (4, 'W', 'Please Wait 30 Days and Resubmit'),
  (4, 'X', 'Please Wait 10 Days and Resubmit'),
  (4, 'Y', 'Do Not Resubmit; We Will Hold Your Request and Respond Again Shortly');
-- list 5: coverage level codes (EB02)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (5, 'CHD', 'Children Only'),
  (5, 'DEP', 'Dependents Only'),
  (5, 'ECH', 'Employee and Children'),
  (5, 'EMP', 'Employee Only'),
  (5, 'ESP', 'Employee and Spouse'),
  (5, 'FAM', 'Family'),
  (5, 'IND', 'Individual'),
  (5, 'SPC', 'Spouse and Children'),
  (5, 'SPO', 'Spouse Only');
-- list 6: service type codes (EB03)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (6, '1', 'Medical Care'),
  (6, '2', 'Surgical'),
  (6, '3', 'Consultation'),
  (6, '4', 'Diagnostic X-Ray'),
  (6, '5', 'Diagnostic Lab'),
  (6, '6', 'Radiation Therapy'),
  (6, '7', 'Anesthesia'),
  (6, '8', 'Surgical Assistance'),
  (6, '12', 'Durable Medical Equipment Purchase'),
  (6, '18', 'Durable Medical Equipment Rental'),
  (6, '30', 'Health Benefit Plan Coverage'),
  (6, '33', 'Chiropractic'),
  (6, '35', 'Dental Care'),
  (6, '42', 'Home Health Care'),
  (6, '45', 'Hospice'),
  (6, '47', 'Hospital'),
  (6, '48', 'Hospital - Inpatient'),
  (6, '50', 'Hospital - Outpatient'),
  (6, '51', 'Hospital - Emergency Accident'),
  (6, '52', 'Hospital - Emergency Medical'),
  (6, '53', 'Hospital - Ambulatory Surgical'),
  (6, '86', 'Emergency Services'),
  (6, '88', 'Pharmacy'),
  (6, '98', 'Professional (Physician) Visit - Office'),
  (6, 'AL', 'Vision (Optometry)'),
  (6, 'MH', 'Mental Health'),
  (6, 'UC', 'Urgent Care');
-- list 7: eligibility or benefit information codes (EB01)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (7, '1', 'Active Coverage'),
  (7, '2', 'Active - Full Risk Capitation'),
  (7, '3', 'Active - Services Capitated'),
  (7, '4', 'Active - Services Capitated to Primary Care Physician'),
  (7, '5', 'Active - Pending Investigation'),
  (7, '6', 'Inactive'),
  (7, '7', 'Inactive - Pending Eligibility Update'),
  (7, '8', 'Inactive - Pending Investigation'),
  (7, 'A', 'Co-Insurance'),
  (7, 'B', 'Co-Payment'),
  (7, 'C', 'Deductible'),
  (7, 'CB', 'Coverage Basis'),
  (7, 'D', 'Benefit Description'),
  (7, 'E', 'Exclusions'),
  (7, 'F', 'Limitations'),
  (7, 'G', 'Out of Pocket (Stop Loss)'),
  (7, 'H', 'Unlimited'),
  (7, 'I', 'Non-Covered'),
  (7, 'J', 'Cost Containment'),
  (7, 'K', 'Reserve'),
  (7, 'L', 'Primary Care Provider'),
  (7, 'M', 'Pre-existing Condition'),
  (7, 'MC', 'Managed Care Coordinator'),
  (7, 'N', 'Services Restricted to Following Provider'),
  (7, 'O', 'Not Deemed a Medical Necessity'),
  (7, 'P', 'Benefit Disclaimer'),
  (7, 'Q', 'Second Surgical Opinion Required'),
  (7, 'R', 'Other or Additional Payor'),
  (7, 'S', 'Prior Year(s) History'),
  (7, 'T', 'Card(s) Reported Lost/Stolen'),
  (7, 'U', 'Contact Following Entity for Eligibility or Benefit Information'),
  (7, 'V', 'Cannot Process'),
  (7, 'W', 'Other Source of Data'),
  (7, 'X', 'Health Care Facility'),
  (7, 'Y', 'Spend Down');
-- list 9: time period qualifiers (EB06)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (9, '6', 'Hour'),
  (9, '7', 'Day'),
  (9, '13', '24 Hours'),
  (9, '21', 'Years'),
  (9, '22', 'Service Year'),
  (9, '23', 'Calendar Year'),
  (9, '24', 'Year to Date'),
  (9, '25', 'Contract'),
  (9, '26', 'Episode'),
  (9, '27', 'Visit'),
  (9, '28', 'Outlier'),
  (9, '29', 'Remaining'),
  (9, '30', 'Exceeded'),
  (9, '31', 'Not Exceeded'),
  (9, '32', 'Lifetime'),
  (9, '33', 'Lifetime Remaining'),
  (9, '34', 'Month'),
  (9, '35', 'Week'),
  (9, '36', 'Admission');
-- list 10: quantity qualifiers (EB09)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (10, '8H', 'Minimum'),
  (10, '99', 'Quantity Used'),
  (10, 'CA', 'Covered - Actual'),
  (10, 'CE', 'Covered - Estimated'),
  (10, 'D3', 'Number of Co-insurance Days'),
  (10, 'DB', 'Deductible Blood Units'),
  (10, 'DY', 'Days'),
  (10, 'HS', 'Hours'),
  (10, 'LA', 'Life-time Reserve - Actual'),
  (10, 'LE', 'Life-time Reserve - Estimated'),
  (10, 'M2', 'Maximum'),
  (10, 'MN', 'Month'),
  (10, 'P6', 'Number of Services or Procedures'),
  (10, 'QA', 'Quantity Approved'),
  (10, 'S7', 'Age, High Value'),
  (10, 'S8', 'Age, Low Value'),
  (10, 'VS', 'Visits'),
  (10, 'YY', 'Years');
-- list 12: segment syntax error codes (AK304, IK304)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (12, '1', 'Unrecognized segment ID'),
  (12, '2', 'Unexpected segment'),
  (12, '3', 'Mandatory segment missing'),
  (12, '4', 'Loop Occurs Over Maximum Times'),
  (12, '5', 'Segment Exceeds Maximum Use'),
  (12, '6', 'Segment Not in Defined Transaction Set'),
  (12, '7', 'Segment Not in Proper Sequence'),
  (12, '8', 'Segment Has Data Element Errors'),
  (12, 'I4', 'Implementation "Not Used" Segment Present'),
  (12, 'I6', 'Implementation Dependent Segment Missing'),
  (12, 'I7', 'Implementation Loop Occurs Under Minimum Times'),
  (12, 'I8', 'Implementation Segment Below Minimum Use'),
  (12, 'I9', 'Implementation Dependent "Not Used" Segment Present');
-- list 13: element syntax error codes (AK403, IK403)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (13, '1', 'Required Data Element Missing'),
  (13, '2', 'Conditional Required Data Element Missing'),
  (13, '3', 'Too Many Data Elements'),
  (13, '4', 'Data Element Too Short'),
  (13, '5', 'Data Element Too Long'),
  (13, '6', 'Invalid Character In Data Element'),
  (13, '7', 'Invalid Code Value'),
  (13, '8', 'Invalid Date'),
  (13, '9', 'Invalid Time'),
  (13, '10', 'Exclusion Condition Violated'),
  (13, '12', 'Too Many Repetitions'),
  (13, '13', 'Too Many Components'),
  (13, 'I6', 'Code Value Not Used in Implementation'),
  (13, 'I9', 'Implementation Dependent Data Element Missing'),
  (13, 'I10', 'Implementation "Not Used" Data Element Present'),
  (13, 'I11', 'Implementation Too Few Repetitions'),
  (13, 'I12', 'Implementation Pattern Match Failure'),
  (13, 'I13', 'Implementation Dependent "Not Used" Data Element Present');
-- list 14: transaction set syntax error codes (AK502, IK502)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (14, '1', 'Transaction Set Not Supported'),
  (14, '2', 'Transaction Set Trailer Missing'),
  (14, '3', 'Transaction Set Control Number in Header and Trailer Do Not Match'),
  (14, '4', 'Number of Included Segments Does Not Match Actual Count'),
  (14, '5', 'One or More Segments in Error'),
  (14, '6', 'Missing or Invalid Transaction Set Identifier'),
  (14, '7', 'Missing or Invalid Transaction Set Control Number'),
  (14, '18', 'Transaction Set Not in Functional Group'),
  (14, '19', 'Invalid Transaction Set Implementation Convention Reference'),
  (14, '23', 'Transaction Set Control Number Not Unique within the Functional Group'),
  (14, 'I5', 'Implementation One or More Segments in Error'),
  (14, 'I6', 'Implementation Convention Not Supported');
-- list 15: functional group syntax error codes (AK905)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (15, '1', 'Functional Group Not Supported'),
  (15, '2', 'Functional Group Version Not Supported'),
  (15, '3', 'Functional Group Trailer Missing'),
  (15, '4', 'Group Control Number in the Functional Group Header and Trailer Do Not Agree'),
  (15, '5', 'Number of Included Transaction Sets Does Not Match Actual Count'),
  (15, '6', 'Group Control Number Violates Syntax'),
  (15, '19', 'Functional Group Control Number not Unique within Interchange');
-- list 16: in plan network indicators (EB12)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (16, 'N', 'Out of Plan-Network'),
  (16, 'U', 'Unknown'),
  (16, 'W', 'Not Applicable'),
  (16, 'Y', 'In Plan-Network');
-- list 17: entity identifier codes of benefit related entities (NM101)
INSERT INTO EdiCodeDescriptions (CodeListID, Code, Description) VALUES
  (17, '13', 'Contracted Service Provider'),
  (17, '1I', 'Preferred Provider Organization (PPO)'),
  (17, '1P', 'Provider'),
  (17, '2B', 'Third-Party Administrator'),
  (17, '36', 'Employer'),
  (17, '73', 'Other Physician'),
  (17, 'FA', 'Facility'),
  (17, 'GP', 'Gateway Provider'),
  (17, 'GW', 'Group'),
  (17, 'I3', 'Independent Physicians Association (IPA)'),
  (17, 'IL', 'Insured or Subscriber'),
  (17, 'LR', 'Legal Representative'),
  (17, 'P3', 'Primary Care Provider'),
  (17, 'P4', 'Prior Insurance Carrier'),
  (17, 'P5', 'Plan Sponsor'),
  (17, 'PR', 'Payer'),
  (17, 'PRP', 'Primary Payer'),
  (17, 'SEP', 'Secondary Payer'),
  (17, 'TTP', 'Tertiary Payer'),
  (17, 'VER', 'Party Performing Verification'),
  (17, 'VN', 'Vendor'),
  (17, 'X3', 'Utilization Management Organization'),
  (17, 'Y2', 'Managed Care Organization');

-- 012_BelriBexEdi Edi270MessageData: the data of a 270 eligibility request. A patient's cases with
-- their provider, the insurance of a case by priority (1 primary, 2 secondary, 3 tertiary) with its
-- insured (the subscriber, a patient too), the appointments, the insurances with their payer and
-- receiver, the providers and their eligibility enrolment with a payer (password stored encrypted
-- for Welnenix), and the receivers (clearing houses) with their URL and login.
CREATE TABLE EdiPatient (PatientID varchar(20), LastName varchar(40), FirstName varchar(40), MiddleName varchar(40), BirthDate datetime,
  Sex varchar(1));
CREATE TABLE EdiCase (PatientID varchar(20), CaseID int, ProviderCode varchar(20), FacilityCode varchar(20));
CREATE TABLE EdiCaseInsurance (PatientID varchar(20), CaseID int, Priority int, InsuranceCode varchar(20), InsuredID varchar(20),
  PolicyNumber varchar(30), GroupNumber varchar(30));
CREATE TABLE EdiAppointment (AppointmentID int, PatientID varchar(20), CaseID int);
CREATE TABLE EdiInsurance (InsuranceCode varchar(20), Name varchar(60), InsuranceCategory varchar(20), PayerID varchar(20), ReceiverID int,
  EligibilityPasswordRequired varchar(1), EligibilityUserNameRequired varchar(1));
CREATE TABLE EdiProvider (ProviderCode varchar(20), LastName varchar(40), FirstName varchar(40), NPI varchar(10), TaxID varchar(10));
CREATE TABLE EdiProviderEnrollment (ProviderCode varchar(20), InsuranceCode varchar(20), UserID varchar(30), Password varchar(100));
CREATE TABLE EdiReceiver (ReceiverID int, ReceiverCode varchar(20), Name varchar(60), ServerUrl varchar(255), HostName varchar(60),
  LoginID varchar(30), LoginPassword varchar(100), CertificateFile varchar(255), SubmitterID varchar(15));
-- 012 Edi270EntityFactory: the XML message templates of a payer (MessageType EDI270, TemplateType DATA
-- or OUTPUT) and the values its data tokens take (<DataToken:TemplateField> takes the message data's
-- DataField).
CREATE TABLE EdiMessageTemplate (PayerID varchar(20), MessageType varchar(10), TemplateType varchar(10), Template text);
CREATE TABLE EdiTemplateFieldMapping (PayerID varchar(20), MessageType varchar(10), TemplateField varchar(60), DataField varchar(60));
-- 012 Edi270TransactionProcessor (kept) and Edi270MessageData (read by TransactionID): the 270
-- transactions sent, by batch.
CREATE TABLE EdiTransaction (TransactionID INTEGER PRIMARY KEY, BatchID int, PatientID varchar(20), PayerID varchar(20),
  ProviderCode varchar(20), AppointmentID int, CaseID int, TransactionType varchar(10), Request text, Response text, TransactionDate datetime);
