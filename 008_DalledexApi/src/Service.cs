/*
 * Client-side contracts and asynchronous proxies for three remote services named Patient,
 * Medication and Terminology, built on the RemObjects SDK message and channel types. Each service
 * has a synchronous interface that returns its result through an out parameter, an asynchronous
 * interface of Begin/End pairs, and a proxy class that implements the asynchronous pairs. A Begin
 * method gets a message from the base proxy, names the remote method and interface, writes the
 * arguments under fixed names, finalizes the message and hands it to the client channel for
 * dispatch. The matching End method must be given the IAsyncResult returned by that Begin call,
 * because it reads the reply out of the message that result carries. It then reads the value
 * stored under "__ReturnValue" and clears the message.
 */
namespace Dalledex.Api {
  using System;
  using RemObjects.SDK;
  
  /// <summary>
  /// Interface that wraps all methods declared on the Patient
  /// </summary>
  public interface IPatient {
    /// <summary>
    /// Results come back through the out parameter __Result rather than a return value, so a caller
    /// declares the target variable first; the asynchronous counterpart returns the same array type
    /// from its End method instead.
    /// </summary>
    void GetMedications(String apiKey, int chartId, out PrescribedMedicationInfo1[] __Result);
    /// <summary>
    /// AddNote has no __Result parameter, so a caller gets nothing back from it; the asynchronous
    /// EndAddNote likewise returns void.
    /// </summary>
    void AddNote(String apiKey, int patientId, int chartId, PatientNoteInfo1 patientNote);
    void GetAllergies(String apiKey, int chartId, out AllergyInfo1[] __Result);
    void GetProblems(String apiKey, int chartId, out ProblemInfo1[] __Result);
    void GetProcedures(String apiKey, int chartId, out ProcedureInfo1[] __Result);
    /// <summary>
    /// GetChart, GetVitalSigns and GetNotes take both a patient id and a chart id, while
    /// GetMedications, GetAllergies, GetProblems and GetProcedures take only the chart id.
    /// </summary>
    void GetChart(String apiKey, int patientId, int chartId, out ChartInfo1 __Result);
    void GetVitalSigns(String apiKey, int patientId, int chartId, out VitalSignInfo1[] __Result);
    void GetNotes(String apiKey, int patientId, int chartId, out PatientNoteInfo1[] __Result);
    /// <summary>
    /// Unlike the methods above, the chart identifier here is a String named chartID, not an int,
    /// and the proxy sends it as an ANSI string.
    /// </summary>
    void GetPatientDetail(String apiKey, String chartID, out PatientDetail1 __Result);
    /// <summary>
    /// CreatePatient yields a String; EndCreatePatient reads it with ReadAnsiString rather than the
    /// typed Read used for the other results.
    /// </summary>
    void CreatePatient(String apiKey, PatientInfo1 basicPatientInfo, out String __Result);
  }
  
  /// <summary>
  /// Interface wrapper for asynchronous calls to Patient
  /// </summary>
  /// <remarks>
  /// Call the BeginXXX methods to execute XXX asynchronously.
  /// </remarks>
  public interface IPatient_Async {
    /// <summary>
    /// Every Begin method takes the call's own arguments plus a callback and a user-data object,
    /// both handed unchanged to the channel's AsyncDispatch; the IAsyncResult it returns is the
    /// only handle needed later by the matching End method.
    /// </summary>
    IAsyncResult BeginGetMedications(String apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    PrescribedMedicationInfo1[] EndGetMedications(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetAllergies(String apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    AllergyInfo1[] EndGetAllergies(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetProblems(String apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    ProblemInfo1[] EndGetProblems(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetProcedures(String apiKey, int chartId, AsyncCallback __Callback, object __UserData);
    ProcedureInfo1[] EndGetProcedures(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetChart(String apiKey, int patientId, int chartId, AsyncCallback __Callback, object __UserData);
    ChartInfo1 EndGetChart(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetVitalSigns(String apiKey, int patientId, int chartId, AsyncCallback __Callback, object __UserData);
    VitalSignInfo1[] EndGetVitalSigns(IAsyncResult __AsyncResult);
    IAsyncResult BeginAddNote(String apiKey, int patientId, int chartId, PatientNoteInfo1 patientNote, AsyncCallback __Callback, object __UserData);
    /// <summary>
    /// EndAddNote has no value to hand back, but it still has to be called with the IAsyncResult so
    /// that the reply message gets cleared.
    /// </summary>
    void EndAddNote(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetNotes(String apiKey, int patientId, int chartId, AsyncCallback __Callback, object __UserData);
    PatientNoteInfo1[] EndGetNotes(IAsyncResult __AsyncResult);
    IAsyncResult BeginGetPatientDetail(String apiKey, String chartID, AsyncCallback __Callback, object __UserData);
    PatientDetail1 EndGetPatientDetail(IAsyncResult __AsyncResult);
    IAsyncResult BeginCreatePatient(String apiKey, PatientInfo1 basicPatientInfo, AsyncCallback __Callback, object __UserData);
    String EndCreatePatient(IAsyncResult __AsyncResult);
  }
  
  /// <summary>
  /// Client-side implementation of Patient_Async
  /// </summary>
  public class Patient_AsyncProxy : AsyncProxy, IPatient_Async, IROService_Async, IROService {
    
    /// <summary>
    /// NoInlining keeps each proxy member a separate method that the JIT will not fold into its
    /// callers; every constructor passes its arguments straight to the AsyncProxy base and does
    /// nothing else.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Patient_AsyncProxy(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel) : 
        base(aMessage, aClientChannel) {
    }
    
    /// <summary>
    /// The extra aOverrideInterfaceName goes to the base constructor; the Begin methods ask
    /// __GetActiveInterfaceName for the interface name instead of calling __GetInterfaceName
    /// directly.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Patient_AsyncProxy(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel, string aOverrideInterfaceName) : 
        base(aMessage, aClientChannel, aOverrideInterfaceName) {
    }
    
    /// <summary>
    /// This overload and the next build the proxy from an existing IRemoteService rather than from
    /// an explicit message and channel pair.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Patient_AsyncProxy(RemObjects.SDK.IRemoteService aRemoteService) : 
        base(aRemoteService) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Patient_AsyncProxy(RemObjects.SDK.IRemoteService aRemoteService, string aOverrideInterfaceName) : 
        base(aRemoteService, aOverrideInterfaceName) {
    }
    
    /// <summary>
    /// The Uri and String overloads give the base class only an address, so the base constructor
    /// has to set up the message and channel that __GetMessage and __ClientChannel later return.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Patient_AsyncProxy(Uri aUri) : 
        base(aUri) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Patient_AsyncProxy(String aUrl) : 
        base(aUrl) {
    }
    
    /// <summary>
    /// Supplies the interface name that the base class works with when no override name was passed
    /// in.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    protected override string __GetInterfaceName() {
      // Must match the service name the remote side exposes for these calls; the Medication and
      // Terminology proxies return their own names in the same way.
      return @"Patient";
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetMedications(String apiKey, int chartId, System.AsyncCallback __Callback, object __UserData) {
      // Each Begin call asks the base for its message object, and the End method later reads the
      // reply back from the IAsyncResult, so one call's reply is tied to that result.
      IMessage __Message = __GetMessage();
      // Sets the remote method name, the active interface name and a fixed namespace string on the
      // request; the method name has to match the remote operation exactly, since it is the only
      // thing naming the call.
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetMedications", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      // Arguments are written under names equal to the C# parameter names and in declaration
      // order; renaming or reordering a parameter changes what is sent.
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"chartId", chartId);
      // FinalizeMessage comes after the last argument write and before dispatch, so every argument
      // has to be written before this line.
      __Message.FinalizeMessage();
      // AsyncDispatch returns at once with an IAsyncResult; the callback, if one is given, runs
      // when the reply is in, and the caller then passes this result to EndGetMedications.
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual PrescribedMedicationInfo1[] EndGetMedications(System.IAsyncResult __AsyncResult) {
      // The explicit cast throws InvalidCastException if the IAsyncResult does not implement
      // IClientAsyncResult, so only a result returned by a Begin call on this proxy's channel
      // should be passed in.
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // The reply is read by the fixed name "__ReturnValue" and typed as an array; it then goes
      // through object before the cast to the array type.
      var __ReturnValue = (PrescribedMedicationInfo1[])((object)__Message.Read("__ReturnValue", typeof(PrescribedMedicationInfo1[]), StreamingFormat.Unknown));
      // Clear runs only after the return value has been taken out, so the read above must stay
      // ahead of it.
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetAllergies(String apiKey, int chartId, System.AsyncCallback __Callback, object __UserData) {
      // Same request pattern as BeginGetMedications; only the remote method name "GetAllergies"
      // differs.
      IMessage __Message = __GetMessage();
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetAllergies", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"chartId", chartId);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual AllergyInfo1[] EndGetAllergies(System.IAsyncResult __AsyncResult) {
      // Same reply handling as EndGetMedications, reading an AllergyInfo1 array.
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      var __ReturnValue = (AllergyInfo1[])((object)__Message.Read("__ReturnValue", typeof(AllergyInfo1[]), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetProblems(String apiKey, int chartId, System.AsyncCallback __Callback, object __UserData) {
      // Same request pattern, sending apiKey and chartId to the remote method "GetProblems".
      IMessage __Message = __GetMessage();
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetProblems", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"chartId", chartId);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual ProblemInfo1[] EndGetProblems(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // Reads the ProblemInfo1 array stored under "__ReturnValue" before the message is cleared.
      var __ReturnValue = (ProblemInfo1[])((object)__Message.Read("__ReturnValue", typeof(ProblemInfo1[]), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetProcedures(String apiKey, int chartId, System.AsyncCallback __Callback, object __UserData) {
      // Same request pattern, sending apiKey and chartId to the remote method "GetProcedures".
      IMessage __Message = __GetMessage();
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetProcedures", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"chartId", chartId);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual ProcedureInfo1[] EndGetProcedures(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // Reads the ProcedureInfo1 array stored under "__ReturnValue" before the message is cleared.
      var __ReturnValue = (ProcedureInfo1[])((object)__Message.Read("__ReturnValue", typeof(ProcedureInfo1[]), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetChart(String apiKey, int patientId, int chartId, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // GetChart adds patientId before chartId, in the same order as its parameter list.
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetChart", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"patientId", patientId);
      __Message.WriteInt32(@"chartId", chartId);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual ChartInfo1 EndGetChart(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // The result is a single ChartInfo1 object, not an array.
      var __ReturnValue = (ChartInfo1)((object)__Message.Read("__ReturnValue", typeof(ChartInfo1), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetVitalSigns(String apiKey, int patientId, int chartId, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // Same shape as BeginGetChart: apiKey, patientId, then chartId, sent to "GetVitalSigns".
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetVitalSigns", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"patientId", patientId);
      __Message.WriteInt32(@"chartId", chartId);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual VitalSignInfo1[] EndGetVitalSigns(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // Reads the VitalSignInfo1 array stored under "__ReturnValue" before the message is cleared.
      var __ReturnValue = (VitalSignInfo1[])((object)__Message.Read("__ReturnValue", typeof(VitalSignInfo1[]), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginAddNote(String apiKey, int patientId, int chartId, PatientNoteInfo1 patientNote, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // AddNote writes a structured argument after the two ids, so its payload is larger than that
      // of the read-only calls.
      __Message.InitializeRequestMessage(this.__ClientChannel, "AddNote", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"patientId", patientId);
      __Message.WriteInt32(@"chartId", chartId);
      // The note object goes through the typed Write with its declared type and
      // StreamingFormat.Unknown, not through a string or integer writer.
      __Message.Write("patientNote", patientNote, typeof(PatientNoteInfo1), StreamingFormat.Unknown);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual void EndAddNote(System.IAsyncResult __AsyncResult) {
      // The message is still taken from the IAsyncResult so that it can be cleared, even though
      // nothing is read from it.
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      __Message.Clear();
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetNotes(String apiKey, int patientId, int chartId, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // Sends apiKey, patientId and chartId to "GetNotes", in the same order as BeginGetChart.
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetNotes", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteInt32(@"patientId", patientId);
      __Message.WriteInt32(@"chartId", chartId);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual PatientNoteInfo1[] EndGetNotes(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // Reads the PatientNoteInfo1 array stored under "__ReturnValue" before the message is
      // cleared.
      var __ReturnValue = (PatientNoteInfo1[])((object)__Message.Read("__ReturnValue", typeof(PatientNoteInfo1[]), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginGetPatientDetail(String apiKey, String chartID, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // GetPatientDetail sends two strings and no integer ids.
      __Message.InitializeRequestMessage(this.__ClientChannel, "GetPatientDetail", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      // The chart identifier goes as an ANSI string here, so a numeric chart id has to be turned
      // into text by the caller first.
      __Message.WriteAnsiString(@"chartID", chartID);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual PatientDetail1 EndGetPatientDetail(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // The reply is a single PatientDetail1 object.
      var __ReturnValue = (PatientDetail1)((object)__Message.Read("__ReturnValue", typeof(PatientDetail1), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginCreatePatient(String apiKey, PatientInfo1 basicPatientInfo, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // CreatePatient sends only the API key and the patient record.
      __Message.InitializeRequestMessage(this.__ClientChannel, "CreatePatient", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      // The patient record is written with the typed Write under the name "basicPatientInfo".
      __Message.Write("basicPatientInfo", basicPatientInfo, typeof(PatientInfo1), StreamingFormat.Unknown);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual string EndCreatePatient(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // The return value is a plain string, so it is read with ReadAnsiString and needs no cast
      // through object.
      var __ReturnValue = (string)(__Message.ReadAnsiString("__ReturnValue"));
      __Message.Clear();
      return __ReturnValue;
    }
  }
  
  /// <summary>
  /// Interface that wraps all methods declared on the Medication
  /// </summary>
  public interface IMedication {
    /// <summary>
    /// Medication exposes one operation, which takes a search string as text along with the API
    /// key.
    /// </summary>
    void Search(String apiKey, String searchString, out MedicationInfo1[] __Result);
  }
  
  /// <summary>
  /// Interface wrapper for asynchronous calls to Medication
  /// </summary>
  /// <remarks>
  /// Call the BeginXXX methods to execute XXX asynchronously.
  /// </remarks>
  public interface IMedication_Async {
    /// <summary>
    /// Begin/End pair for Search; EndSearch must get the IAsyncResult that BeginSearch returned.
    /// </summary>
    IAsyncResult BeginSearch(String apiKey, String searchString, AsyncCallback __Callback, object __UserData);
    MedicationInfo1[] EndSearch(IAsyncResult __AsyncResult);
  }
  
  /// <summary>
  /// Client-side implementation of Medication_Async
  /// </summary>
  public class Medication_AsyncProxy : AsyncProxy, IMedication_Async, IROService_Async, IROService {
    
    /// <summary>
    /// The constructors mirror those of Patient_AsyncProxy and only forward their arguments to
    /// AsyncProxy.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Medication_AsyncProxy(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel) : 
        base(aMessage, aClientChannel) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Medication_AsyncProxy(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel, string aOverrideInterfaceName) : 
        base(aMessage, aClientChannel, aOverrideInterfaceName) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Medication_AsyncProxy(RemObjects.SDK.IRemoteService aRemoteService) : 
        base(aRemoteService) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Medication_AsyncProxy(RemObjects.SDK.IRemoteService aRemoteService, string aOverrideInterfaceName) : 
        base(aRemoteService, aOverrideInterfaceName) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Medication_AsyncProxy(Uri aUri) : 
        base(aUri) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Medication_AsyncProxy(String aUrl) : 
        base(aUrl) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    protected override string __GetInterfaceName() {
      // The default interface name for this proxy; the Begin method still asks
      // __GetActiveInterfaceName, so an override name given to a constructor can take its place.
      return @"Medication";
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginSearch(String apiKey, String searchString, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // The remote method name is the bare "Search"; the interface name sent along with it is what
      // tells it apart from other services.
      __Message.InitializeRequestMessage(this.__ClientChannel, "Search", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      // The search text is written as an ANSI string, the same way as the API key.
      __Message.WriteAnsiString(@"searchString", searchString);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual MedicationInfo1[] EndSearch(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // Reads the MedicationInfo1 array stored under "__ReturnValue", then clears the message
      // before returning.
      var __ReturnValue = (MedicationInfo1[])((object)__Message.Read("__ReturnValue", typeof(MedicationInfo1[]), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
  }
  
  /// <summary>
  /// Interface that wraps all methods declared on the Terminology
  /// </summary>
  public interface ITerminology {
    /// <summary>
    /// Terminology search takes two enum arguments that choose the search type and the domain, plus
    /// a chart ID passed as a string.
    /// </summary>
    void SearchTerminology(String apiKey, String searchString, TerminologySearchTypeEnum searchType, TerminologyDomainEnum terminologyDomain, String chartID, out TerminologyInfo1[] __Result);
  }
  
  /// <summary>
  /// Interface wrapper for asynchronous calls to Terminology
  /// </summary>
  /// <remarks>
  /// Call the BeginXXX methods to execute XXX asynchronously.
  /// </remarks>
  public interface ITerminology_Async {
    /// <summary>
    /// The Begin method carries all five call arguments ahead of the usual callback and user data.
    /// </summary>
    IAsyncResult BeginSearchTerminology(String apiKey, String searchString, TerminologySearchTypeEnum searchType, TerminologyDomainEnum terminologyDomain, String chartID, AsyncCallback __Callback, object __UserData);
    TerminologyInfo1[] EndSearchTerminology(IAsyncResult __AsyncResult);
  }
  
  /// <summary>
  /// Client-side implementation of Terminology_Async
  /// </summary>
  public class Terminology_AsyncProxy : AsyncProxy, ITerminology_Async, IROService_Async, IROService {
    
    /// <summary>
    /// The constructors again only forward their arguments to AsyncProxy, as in the other two
    /// proxies.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Terminology_AsyncProxy(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel) : 
        base(aMessage, aClientChannel) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Terminology_AsyncProxy(RemObjects.SDK.IMessage aMessage, RemObjects.SDK.IClientChannel aClientChannel, string aOverrideInterfaceName) : 
        base(aMessage, aClientChannel, aOverrideInterfaceName) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Terminology_AsyncProxy(RemObjects.SDK.IRemoteService aRemoteService) : 
        base(aRemoteService) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Terminology_AsyncProxy(RemObjects.SDK.IRemoteService aRemoteService, string aOverrideInterfaceName) : 
        base(aRemoteService, aOverrideInterfaceName) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Terminology_AsyncProxy(Uri aUri) : 
        base(aUri) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public Terminology_AsyncProxy(String aUrl) : 
        base(aUrl) {
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    protected override string __GetInterfaceName() {
      // The default interface name for this proxy, which an override name passed to a constructor
      // can replace.
      return @"Terminology";
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)] 
    public virtual System.IAsyncResult BeginSearchTerminology(String apiKey, String searchString, TerminologySearchTypeEnum searchType, TerminologyDomainEnum terminologyDomain, String chartID, System.AsyncCallback __Callback, object __UserData) {
      IMessage __Message = __GetMessage();
      // Same request setup as the other proxies, naming the remote method "SearchTerminology".
      __Message.InitializeRequestMessage(this.__ClientChannel, "SearchTerminology", __GetActiveInterfaceName(), @"http://api.plutomedical.com");
      __Message.WriteAnsiString(@"apiKey", apiKey);
      __Message.WriteAnsiString(@"searchString", searchString);
      // Enum values go through the typed Write with their enum type, not through WriteInt32, so
      // the library decides how they are encoded.
      __Message.Write("searchType", searchType, typeof(TerminologySearchTypeEnum), StreamingFormat.Unknown);
      __Message.Write("terminologyDomain", terminologyDomain, typeof(TerminologyDomainEnum), StreamingFormat.Unknown);
      // chartID is written last, after both enums, matching the parameter order of the interface.
      __Message.WriteAnsiString(@"chartID", chartID);
      __Message.FinalizeMessage();
      return __ClientChannel.AsyncDispatch(__Message, __Callback, __UserData);
    }
    
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
    public virtual TerminologyInfo1[] EndSearchTerminology(System.IAsyncResult __AsyncResult) {
      var __Message = ((IClientAsyncResult)__AsyncResult).Message;
      // Reads the TerminologyInfo1 array stored under "__ReturnValue", and only then clears the
      // message.
      var __ReturnValue = (TerminologyInfo1[])((object)__Message.Read("__ReturnValue", typeof(TerminologyInfo1[]), StreamingFormat.Unknown));
      __Message.Clear();
      return __ReturnValue;
    }
  }
}
