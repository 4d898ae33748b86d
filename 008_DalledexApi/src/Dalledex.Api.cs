/*
 * Declares the client/server contract carried by the RemObjects SDK: service interfaces for
 * authentication, billing, patients, practices, providers, scheduling, medications, terminology
 * and a host-side group, plus the remotable enums they exchange and one event sink. Each service
 * has an _Async twin whose Begin method takes the same arguments plus a callback and user-state
 * object, and whose End method returns what the synchronous call returns. Most calls take an
 * apiKey string first. The IMSLSpecific calls and the two version checks take no key. The file
 * holds only declarations, so any change to a signature or enum number must match on both ends of
 * the connection.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using RemObjects.SDK;
using System.Resources;


namespace Dalledex.Api {
  /// <summary>
  /// Marked remotable so it can travel in calls and data types. Each member has an explicit number,
  /// so renumbering one changes which status a given int maps to on either side.
  /// </summary>
  [RemObjects.SDK.RemotableAttribute()]
  public enum AppointmentStatusEnum : int {
    
    /// <summary>
    /// Zero is also the C# default for an unassigned field of this enum, so a status that was never
    /// set reads as Unconfirmed_Pending.
    /// </summary>
    Unconfirmed_Pending = 0,
    
    Confirmed = 1,
    
    CheckedIn_Waiting = 2,
    
    Missed = 3,
    
    Cancelled = 4,
    
    BeingSeen = 5,
    
    CheckedOut_Completed = 6,
    
    Rescheduled = 7,
  }

  /// <summary>
  /// Login1 and ValidatePin1 both return UserInfo1, so a password login and a pin check give the
  /// caller the same kind of user record. Both need the practice as well as the user id.
  /// </summary>
  public interface IAuthentication : RemObjects.SDK.IROService {
    
    UserInfo1 Login1(string apiKey, PracticeInfo1 practiceInfo, string userId, string password);
    
    /// <summary>
    /// Same signature as IPractice.GetPracticeList1. It returns the PracticeInfo1 type that Login1
    /// and the pin calls take as input.
    /// </summary>
    PracticeInfo1[] GetPracticeList1(string apiKey);
    
    /// <summary>
    /// The parameter name asks for four digits, but a string allows any length, so any length or
    /// digit check has to happen in the implementation. Success comes back as a bool.
    /// </summary>
    bool CreatePin1(string apiKey, PracticeInfo1 practiceInfo, string userID, string fourdigitpin);
    
    UserInfo1 ValidatePin1(string apiKey, PracticeInfo1 practiceInfo, string userID, string pin);
    
    /// <summary>
    /// Answers for one user within one practice, using the same arguments as CreatePin1 except the
    /// pin itself.
    /// </summary>
    bool PinIsSet1(string apiKey, PracticeInfo1 practiceInfo, string userID);
    
    /// <summary>
    /// Unlike the other calls here, takes no apiKey, so it can be called before a key is known;
    /// IsAPIOutOfDate below is the same.
    /// </summary>
    string GetAPIVersion();
    
    bool IsAPIOutOfDate();
  }
  
  // IAuthentication_Async
  
  public interface IAuthentication_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {
    
    /// <summary>
    /// Begin starts the request and returns an IAsyncResult at once. The matching End must be given
    /// that same IAsyncResult. End waits for the reply, returns what Login1 would return, and
    /// raises any error from the call.
    /// </summary>
    IAsyncResult BeginLogin1(string apiKey, PracticeInfo1 practiceInfo, string userId, string password, AsyncCallback __Callback, object __UserData);
    
    UserInfo1 EndLogin1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetPracticeList1(string apiKey, AsyncCallback __Callback, object __UserData);
    
    PracticeInfo1[] EndGetPracticeList1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginCreatePin1(string apiKey, PracticeInfo1 practiceInfo, string userID, string fourdigitpin, AsyncCallback __Callback, object __UserData);
    
    bool EndCreatePin1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginValidatePin1(string apiKey, PracticeInfo1 practiceInfo, string userID, string pin, AsyncCallback __Callback, object __UserData);
    
    UserInfo1 EndValidatePin1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginPinIsSet1(string apiKey, PracticeInfo1 practiceInfo, string userID, AsyncCallback __Callback, object __UserData);
    
    bool EndPinIsSet1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetAPIVersion(AsyncCallback __Callback, object __UserData);
    
    string EndGetAPIVersion(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginIsAPIOutOfDate(AsyncCallback __Callback, object __UserData);
    
    bool EndIsAPIOutOfDate(IAsyncResult __AsyncResult);
  }

  /// <summary>
  /// Super bills are addressed by a Name string and carried as XmlNode. PostBilling instead sends a
  /// typed BillingPost1 on behalf of a user string and answers with a bool.
  /// </summary>
  public interface IBilling : RemObjects.SDK.IROService {
    
    System.Xml.XmlNode LoadSuperBill(string apiKey, string Name);
    
    /// <summary>
    /// Returns nothing, so a failed save can reach the caller only as an exception; DeleteSuperbill
    /// is the same.
    /// </summary>
    void SaveSuperBill(string apiKey, string Name, System.Xml.XmlNode Data);
    
    string[] GetListOfAvailableSuperBills(string apiKey);
    
    bool PostBilling(string apiKey, string user, BillingPost1 billingPost);
    
    void DeleteSuperbill(string apiKey, string Name);
  }
  
  // IBilling_Async
  
  public interface IBilling_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {
    
    /// <summary>
    /// EndSaveSuperBill and EndDeleteSuperbill return nothing but should still be called. They
    /// complete the request and are where an error from the service reaches the caller.
    /// </summary>
    IAsyncResult BeginLoadSuperBill(string apiKey, string Name, AsyncCallback __Callback, object __UserData);
    
    System.Xml.XmlNode EndLoadSuperBill(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginSaveSuperBill(string apiKey, string Name, System.Xml.XmlNode Data, AsyncCallback __Callback, object __UserData);
    
    void EndSaveSuperBill(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetListOfAvailableSuperBills(string apiKey, AsyncCallback __Callback, object __UserData);
    
    string[] EndGetListOfAvailableSuperBills(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginPostBilling(string apiKey, string user, BillingPost1 billingPost, AsyncCallback __Callback, object __UserData);
    
    bool EndPostBilling(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginDeleteSuperbill(string apiKey, string Name, AsyncCallback __Callback, object __UserData);
    
    void EndDeleteSuperbill(IAsyncResult __AsyncResult);
  }

  /// <summary>
  /// No call here takes an apiKey. Four take a SharedConnectionDataSource string, SetExternalPort
  /// and AddSharedCredential take one value each, and the rest take no arguments.
  /// </summary>
  public interface IMSLSpecific : RemObjects.SDK.IROService {
    
    bool ProductSetupCompleted(string SharedConnectionDataSource, string RegisteredName);

    bool PracticeNameChangeOccured(string SharedConnectionDataSource, string NewPracticeName, string DataBaseNameOrDataSetName);

    /// <summary>
    /// Takes the registered name, the practice name and a database or dataset name for one
    /// practice, and returns a single ApiKeyNPin.
    /// </summary>
    ApiKeyNPin MobileAboutDialogCalled(string SharedConnectionDataSource, string RegisteredName, string PracticeName, string DataBaseNameOrDataSetName);
    
    bool IsServerReachableFromTheInternet(string SharedConnectionDataSource);

    void UpdateServiceIfNeeded();

    string GetHostSpecGUID();
    
    string GetLocalIP();
    
    string GetExternalIP();
    
    int GetExternalPort();
    
    /// <summary>
    /// The int parameter also admits values outside the TCP port range 0–65535, so any range check
    /// belongs to the implementation. The bool reports the outcome.
    /// </summary>
    bool SetExternalPort(int Port);

    /// <summary>
    /// ApiKeyNCredential is both the element type read back here and the single value
    /// AddSharedCredential takes.
    /// </summary>
    ApiKeyNCredential[] GetLoadedCredentials();
    
    bool AddSharedCredential(ApiKeyNCredential credential);

    /// <summary>
    /// Returns nothing, so a caller learns of failure only through an exception.
    /// </summary>
    void GenerateApiKeysForPracticesInLoadedSharedCredentials();
  }
  
  // IMSLSpecific_Async
  
  public interface IMSLSpecific_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {
    
    /// <summary>
    /// Mirrors IMSLSpecific one for one. The void calls still have End methods, and those are the
    /// point where their exceptions reach the caller.
    /// </summary>
    IAsyncResult BeginProductSetupCompleted(string SharedConnectionDataSource, string RegisteredName, AsyncCallback __Callback, object __UserData);
    
    bool EndProductSetupCompleted(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginPracticeNameChangeOccured(string SharedConnectionDataSource, string NewPracticeName, string DataBaseNameOrDataSetName, AsyncCallback __Callback, object __UserData);
    
    bool EndPracticeNameChangeOccured(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginMobileAboutDialogCalled(string SharedConnectionDataSource, string RegisteredName, string PracticeName, string DataBaseNameOrDataSetName, AsyncCallback __Callback, object __UserData);
    
    ApiKeyNPin EndMobileAboutDialogCalled(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginIsServerReachableFromTheInternet(string SharedConnectionDataSource, AsyncCallback __Callback, object __UserData);
    
    bool EndIsServerReachableFromTheInternet(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginUpdateServiceIfNeeded(AsyncCallback __Callback, object __UserData);
    
    void EndUpdateServiceIfNeeded(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetHostSpecGUID(AsyncCallback __Callback, object __UserData);
    
    string EndGetHostSpecGUID(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetLocalIP(AsyncCallback __Callback, object __UserData);
    
    string EndGetLocalIP(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetExternalIP(AsyncCallback __Callback, object __UserData);
    
    string EndGetExternalIP(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetExternalPort(AsyncCallback __Callback, object __UserData);
    
    int EndGetExternalPort(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginSetExternalPort(int Port, AsyncCallback __Callback, object __UserData);
    
    bool EndSetExternalPort(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetLoadedCredentials(AsyncCallback __Callback, object __UserData);
    
    ApiKeyNCredential[] EndGetLoadedCredentials(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginAddSharedCredential(ApiKeyNCredential credential, AsyncCallback __Callback, object __UserData);
    
    bool EndAddSharedCredential(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGenerateApiKeysForPracticesInLoadedSharedCredentials(AsyncCallback __Callback, object __UserData);
    
    void EndGenerateApiKeysForPracticesInLoadedSharedCredentials(IAsyncResult __AsyncResult);
  }

    /// <summary>
    /// The attribute registers this sink under the name MailboxEvents and names
    /// MailboxEvents_EventSinkInvoker as the type the SDK uses to deliver incoming events to it.
    /// </summary>
    [RemObjects.SDK.EventSinkAttribute(Name="MailboxEvents", InvokerClass=typeof(MailboxEvents_EventSinkInvoker))]
    public interface IMailboxEvents : RemObjects.SDK.IROEventSink {
        
        /// <summary>
        /// Carries no arguments. A listener learns only that items are ready and must make a
        /// separate call to read them.
        /// </summary>
        void OnMailboxItemsReady();
    }

  public interface IMedication : RemObjects.SDK.IROService {
    
    /// <summary>
    /// Returns an array for one search string. No paging or result limit appears in the signature.
    /// </summary>
    MedicationInfo1[] Search(string apiKey, string searchString);
  }
  
  // IMedication_Async
  
  public interface IMedication_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {
    /// <summary>
    /// Same arguments as Search plus the callback and user state. EndSearch returns the array
    /// Search would return.
    /// </summary>
    IAsyncResult BeginSearch(string apiKey, string searchString, AsyncCallback __Callback, object __UserData);
    MedicationInfo1[] EndSearch(IAsyncResult __AsyncResult);
  }

  /// <summary>
  /// GetMedications through GetProcedures take only a chartId. GetChart, GetVitalSigns, AddNote and
  /// GetNotes take both patientId and chartId. GetPatientDetail takes the chart id as a string, not
  /// an int.
  /// </summary>
  public interface IPatient : RemObjects.SDK.IROService {
    PrescribedMedicationInfo1[] GetMedications(string apiKey, int chartId);
    
    AllergyInfo1[] GetAllergies(string apiKey, int chartId);
    
    ProblemInfo1[] GetProblems(string apiKey, int chartId);
    
    ProcedureInfo1[] GetProcedures(string apiKey, int chartId);
    
    ChartInfo1 GetChart(string apiKey, int patientId, int chartId);
    
    VitalSignInfo1[] GetVitalSigns(string apiKey, int patientId, int chartId);

    /// <summary>
    /// Returns nothing, so a note that is not stored shows up only as an exception, not as a result
    /// value.
    /// </summary>
    void AddNote(string apiKey, int patientId, int chartId, PatientNoteInfo1 patientNote);
    
    PatientNoteInfo1[] GetNotes(string apiKey, int patientId, int chartId);

    PatientDetail1 GetPatientDetail(string apiKey, string chartID);
    
    /// <summary>
    /// Returns a string, not one of the int ids the other calls in this interface take.
    /// </summary>
    string CreatePatient(string apiKey, PatientInfo1 basicPatientInfo);
  }
  
  // IPatient_Async
  
  public interface IPatient_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {
    /// <summary>
    /// Each Begin/End pair matches one synchronous call in IPatient. EndAddNote returns nothing but
    /// completes the request.
    /// </summary>
    IAsyncResult BeginGetMedications(string apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    PrescribedMedicationInfo1[] EndGetMedications(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetAllergies(string apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    AllergyInfo1[] EndGetAllergies(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetProblems(string apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    ProblemInfo1[] EndGetProblems(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetProcedures(string apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    ProcedureInfo1[] EndGetProcedures(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetChart(string apiKey, int patientId, int chartId, AsyncCallback __Callback, object __UserData);
    ChartInfo1 EndGetChart(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetVitalSigns(string apiKey, int patientId, int chartId, AsyncCallback __Callback, object __UserData);
    VitalSignInfo1[] EndGetVitalSigns(IAsyncResult __AsyncResult);
    IAsyncResult BeginAddNote(string apiKey, int patientId, int chartId, PatientNoteInfo1 patientNote, AsyncCallback __Callback, object __UserData);
    void EndAddNote(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetNotes(string apiKey, int patientId, int chartId, AsyncCallback __Callback, object __UserData);
    PatientNoteInfo1[] EndGetNotes(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetPatientDetail(string apiKey, string chartID, AsyncCallback __Callback, object __UserData);
    PatientDetail1 EndGetPatientDetail(IAsyncResult __AsyncResult);
    IAsyncResult BeginCreatePatient(string apiKey, PatientInfo1 basicPatientInfo, AsyncCallback __Callback, object __UserData);
    string EndCreatePatient(IAsyncResult __AsyncResult);
  }

  /// <summary>
  /// GetProviderList1 is scoped to one PracticeInfo1. The patient, recipient, resource and facility
  /// lists take the apiKey and, for patients, name and birth-date filters.
  /// </summary>
  public interface IPractice : RemObjects.SDK.IROService {
    PracticeInfo1[] GetPracticeList1(string apiKey);
    
    ProviderInfo1[] GetProviderList1(string apiKey, PracticeInfo1 practiceInfo);
    
    /// <summary>
    /// The date of birth is passed as a string like the names, so its format is whatever the
    /// service parses, not a DateTime.
    /// </summary>
    PatientInfo1[] GetPatientList1(string apiKey, string lastName, string firstName, string dateOfBirth);
        
    MessageRecipientInfo1[] GetMessageRecipientList(string apiKey);

    ResourceInfo1[] GetResourcesList1(string apiKey);
    
    FacilityInfo1[] GetFacilitiesList1(string apiKey);
  }
  
  // IPractice_Async
  
  public interface IPractice_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {

    /// <summary>
    /// Same shape as the IAuthentication_Async pair of the same name, so a caller can fetch
    /// practices through either service.
    /// </summary>
    IAsyncResult BeginGetPracticeList1(string apiKey, AsyncCallback __Callback, object __UserData);
    
    PracticeInfo1[] EndGetPracticeList1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetProviderList1(string apiKey, PracticeInfo1 practiceInfo, AsyncCallback __Callback, object __UserData);
    
    ProviderInfo1[] EndGetProviderList1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetPatientList1(string apiKey, string lastName, string firstName, string dateOfBirth, AsyncCallback __Callback, object __UserData);
    
    PatientInfo1[] EndGetPatientList1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetMessageRecipientList(string apiKey, AsyncCallback __Callback, object __UserData);
    
    MessageRecipientInfo1[] EndGetMessageRecipientList(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetResourcesList1(string apiKey, AsyncCallback __Callback, object __UserData);
    
    ResourceInfo1[] EndGetResourcesList1(IAsyncResult __AsyncResult);
    
    IAsyncResult BeginGetFacilitiesList1(string apiKey, AsyncCallback __Callback, object __UserData);
    
    FacilityInfo1[] EndGetFacilitiesList1(IAsyncResult __AsyncResult);
  }

  public interface IProvider : RemObjects.SDK.IROService {

    /// <summary>
    /// Takes a providerId, while GetMailboxItems below takes only a folder type, so the items call
    /// is not scoped by provider in its signature.
    /// </summary>
    MailboxFolderInfo1[] GetMailboxFoldersInfo(string apiKey, int providerId);

    /// <summary>
    /// NotSet (0) is the enum's default, so an uninitialised folderType argument asks for NotSet,
    /// not Inbox.
    /// </summary>
    FolderItemInfo1[] GetMailboxItems(string apiKey, MailboxFolderTypeEnum folderType);

    /// <summary>
    /// Message ids are long, unlike the int ids used for patients, charts, providers and
    /// appointments.
    /// </summary>
    MessageInfo1 GetMessage(string apiKey, long messageId);

    void SendMessage(string apiKey, MessageInfo1 message);
  }

  public interface IProvider_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {

    IAsyncResult BeginGetMailboxFoldersInfo(string apiKey, int providerId, AsyncCallback __Callback, object __UserData);

    MailboxFolderInfo1[] EndGetMailboxFoldersInfo(IAsyncResult __AsyncResult);

    IAsyncResult BeginGetMailboxItems(string apiKey, MailboxFolderTypeEnum folderType, AsyncCallback __Callback, object __UserData);

    FolderItemInfo1[] EndGetMailboxItems(IAsyncResult __AsyncResult);

    IAsyncResult BeginGetMessage(string apiKey, long messageId, AsyncCallback __Callback, object __UserData);

    MessageInfo1 EndGetMessage(IAsyncResult __AsyncResult);

    IAsyncResult BeginSendMessage(string apiKey, MessageInfo1 message, AsyncCallback __Callback, object __UserData);

    void EndSendMessage(IAsyncResult __AsyncResult);
  }

  /// <summary>
  /// GetAppointments1 filters by arrays of providers and resources plus a start and end DateTime.
  /// AddAppointment1 reports its outcome as a bool.
  /// </summary>
  public interface ISchedule : RemObjects.SDK.IROService {
    AppointmentInfo1[] GetAppointments1(string apiKey, ProviderInfo1[] providerInfos, ResourceInfo1[] resourecInfos, DateTime startDate, DateTime endDate);
    
    /// <summary>
    /// CalculateBalance is passed to the service as a flag alongside the appointment id.
    /// </summary>
    AppointmentDetail1 GetAppointmentDetail1(string apiKey, int ApptID, bool CalculateBalance);

    bool AddAppointment1(string apiKey, AppointmentInfo1 appointmentInfo);
  }
  
  // ISchedule_Async
  
  public interface ISchedule_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {
    /// <summary>
    /// The provider and resource arrays are passed through Begin just as in GetAppointments1.
    /// EndGetAppointments1 returns the resulting appointment array.
    /// </summary>
    IAsyncResult BeginGetAppointments1(string apiKey, ProviderInfo1[] providerInfos, ResourceInfo1[] resourecInfos, DateTime startDate, DateTime endDate, AsyncCallback __Callback, object __UserData);
    AppointmentInfo1[] EndGetAppointments1(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetAppointmentDetail1(string apiKey, int ApptID, bool CalculateBalance, AsyncCallback __Callback, object __UserData);
    AppointmentDetail1 EndGetAppointmentDetail1(IAsyncResult __AsyncResult);
    IAsyncResult BeginAddAppointment1(string apiKey, AppointmentInfo1 appointmentInfo, AsyncCallback __Callback, object __UserData);
    bool EndAddAppointment1(IAsyncResult __AsyncResult);
  }

  public interface ITerminology : RemObjects.SDK.IROService {
    /// <summary>
    /// searchType selects Code, Description or CodeSet matching and terminologyDomain picks
    /// procedures or diagnoses. chartID is a string, as in GetPatientDetail.
    /// </summary>
    TerminologyInfo1[] SearchTerminology(string apiKey, string searchString, TerminologySearchTypeEnum searchType, TerminologyDomainEnum terminologyDomain, string chartID);
  }
  
  // ITerminology_Async
  
  public interface ITerminology_Async : RemObjects.SDK.IROService_Async, RemObjects.SDK.IROService {
    /// <summary>
    /// Carries the same five arguments as SearchTerminology ahead of the callback and user state.
    /// </summary>
    IAsyncResult BeginSearchTerminology(string apiKey, string searchString, TerminologySearchTypeEnum searchType, TerminologyDomainEnum terminologyDomain, string chartID, AsyncCallback __Callback, object __UserData);
    TerminologyInfo1[] EndSearchTerminology(IAsyncResult __AsyncResult);
  }

  /// <summary>
  /// Draft is numbered 6 after Outbox 5. The explicit numbers, not the declaration order, are what
  /// a cast from int resolves to.
  /// </summary>
  [RemObjects.SDK.RemotableAttribute()]
  public enum MailboxFolderTypeEnum : int {
    
    NotSet = 0,
    
    Inbox = 1,
    
    Sent = 2,
    
    Saved = 3,
    
    Done = 4,
    
    Outbox = 5,

    Draft = 6,
  }

  /// <summary>
  /// None is 0, so a category field that was never set reads as None, not Message.
  /// </summary>
  [RemObjects.SDK.RemotableAttribute()]
  public enum MessageCategoryEnum : int {
    
    None = 0,
    
    Message = 1,
    
    Task = 2,
  }

  /// <summary>
  /// Default is 0, so a send type left unset is treated as Default, not Reply.
  /// </summary>
  [RemObjects.SDK.RemotableAttribute()]
  public enum MessageSendTypeEnum : int {
    
    Default = 0,
    
    Reply = 1,
    
    ReplyAll = 2,
    
    Forward = 3,
  }

  /// <summary>
  /// ProceduresAll is 0, so a domain argument left at its default searches procedures.
  /// </summary>
  [RemObjects.SDK.RemotableAttribute()]
  public enum TerminologyDomainEnum : int {
    
    ProceduresAll = 0,
    
    DiagnosesAll = 1,
  }

  /// <summary>
  /// Code is 0, so a search type left at its default matches by code.
  /// </summary>
  [RemObjects.SDK.RemotableAttribute()]
  public enum TerminologySearchTypeEnum : int {
    
    Code = 0,
    
    Description = 1,

    CodeSet = 2,
  }

  [RemObjects.SDK.RemotableAttribute()]
  public enum TerminologyTypeEnum : int {
    
    /// <summary>
    /// CPT is 0, so a field of this type left at its default reads as CPT.
    /// </summary>
    CPT = 0,
        
    HCPCS = 1,
    
    ICD = 2,

    ICD9P = 3,
  }
}
