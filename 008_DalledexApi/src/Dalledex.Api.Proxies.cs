using System;
using System.Xml;
using RemObjects.SDK;

namespace Dalledex.Api
{
	/// <summary>
	/// Base of the synchronous service proxies that the Co* factories create. A call follows the convention
	/// of Provider_AsyncProxy: library "Dalledex", the service's interface name and the method name, the
	/// parameters written in order by name, and the result read unnamed in the Standard format.
	/// </summary>
	public abstract class ServiceProxy : Proxy
	{
		protected ServiceProxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		protected ServiceProxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		protected ServiceProxy(Uri aUri) : base(aUri) { }
		protected ServiceProxy(string aUrl) : base(aUrl) { }

		protected T __Call<T>(string aMethod, params object[] namesAndValues)
		{
			IMessage message = __GetMessage();
			lock (message)
			{
				Dispatch(message, aMethod, namesAndValues);
				var result = (T)message.Read("", typeof(T), StreamingFormat.Standard);
				message.Clear();
				return result;
			}
		}

		protected void __Send(string aMethod, params object[] namesAndValues)
		{
			IMessage message = __GetMessage();
			lock (message)
			{
				Dispatch(message, aMethod, namesAndValues);
				message.Clear();
			}
		}

		void Dispatch(IMessage message, string aMethod, object[] namesAndValues)
		{
			message.InitializeRequestMessage(__ClientChannel, "Dalledex", __GetActiveInterfaceName(), aMethod);
			for (int i = 0; i < namesAndValues.Length; i += 2)
			{
				string name = (string)namesAndValues[i];
				switch (namesAndValues[i + 1])
				{
					case string s: message.WriteAnsiString(name, s); break;
					case int n: message.WriteInt32(name, n); break;
					case long l: message.WriteInt64(name, l); break;
					case object value: message.Write(name, value, value.GetType(), StreamingFormat.Standard); break;
					default: message.Write(name, null, typeof(object), StreamingFormat.Standard); break;
				}
			}
			message.FinalizeMessage();
			__ClientChannel.Dispatch(message);
		}
	}

	public class Authentication_Proxy : ServiceProxy, IAuthentication
	{
		public Authentication_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Authentication_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Authentication_Proxy(Uri aUri) : base(aUri) { }
		public Authentication_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Authentication";

		public UserInfo1 Login1(string apiKey, PracticeInfo1 practiceInfo, string userId, string password) =>
			__Call<UserInfo1>("Login1", "apiKey", apiKey, "practiceInfo", practiceInfo, "userId", userId, "password", password);
		public PracticeInfo1[] GetPracticeList1(string apiKey) => __Call<PracticeInfo1[]>("GetPracticeList1", "apiKey", apiKey);
		public bool CreatePin1(string apiKey, PracticeInfo1 practiceInfo, string userID, string fourdigitpin) =>
			__Call<bool>("CreatePin1", "apiKey", apiKey, "practiceInfo", practiceInfo, "userID", userID, "fourdigitpin", fourdigitpin);
		public UserInfo1 ValidatePin1(string apiKey, PracticeInfo1 practiceInfo, string userID, string pin) =>
			__Call<UserInfo1>("ValidatePin1", "apiKey", apiKey, "practiceInfo", practiceInfo, "userID", userID, "pin", pin);
		public bool PinIsSet1(string apiKey, PracticeInfo1 practiceInfo, string userID) =>
			__Call<bool>("PinIsSet1", "apiKey", apiKey, "practiceInfo", practiceInfo, "userID", userID);
		public string GetAPIVersion() => __Call<string>("GetAPIVersion");
		public bool IsAPIOutOfDate() => __Call<bool>("IsAPIOutOfDate");
	}

	public class Billing_Proxy : ServiceProxy, IBilling
	{
		public Billing_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Billing_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Billing_Proxy(Uri aUri) : base(aUri) { }
		public Billing_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Billing";

		public XmlNode LoadSuperBill(string apiKey, string Name) => __Call<XmlNode>("LoadSuperBill", "apiKey", apiKey, "Name", Name);
		public void SaveSuperBill(string apiKey, string Name, XmlNode Data) => __Send("SaveSuperBill", "apiKey", apiKey, "Name", Name, "Data", Data);
		public string[] GetListOfAvailableSuperBills(string apiKey) => __Call<string[]>("GetListOfAvailableSuperBills", "apiKey", apiKey);
		public bool PostBilling(string apiKey, string user, BillingPost1 billingPost) =>
			__Call<bool>("PostBilling", "apiKey", apiKey, "user", user, "billingPost", billingPost);
		public void DeleteSuperbill(string apiKey, string Name) => __Send("DeleteSuperbill", "apiKey", apiKey, "Name", Name);
	}

	/// <summary>The IMSLSpecific service; its proxy and factory carry the other spelling of the product name.</summary>
	public class CALVEZASpecific_Proxy : ServiceProxy, IMSLSpecific
	{
		public CALVEZASpecific_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public CALVEZASpecific_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public CALVEZASpecific_Proxy(Uri aUri) : base(aUri) { }
		public CALVEZASpecific_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "CALVEZASpecific";

		public bool ProductSetupCompleted(string SharedConnectionDataSource, string RegisteredName) =>
			__Call<bool>("ProductSetupCompleted", "SharedConnectionDataSource", SharedConnectionDataSource, "RegisteredName", RegisteredName);
		public bool PracticeNameChangeOccured(string SharedConnectionDataSource, string NewPracticeName, string DataBaseNameOrDataSetName) =>
			__Call<bool>("PracticeNameChangeOccured", "SharedConnectionDataSource", SharedConnectionDataSource, "NewPracticeName", NewPracticeName,
				"DataBaseNameOrDataSetName", DataBaseNameOrDataSetName);
		public ApiKeyNPin MobileAboutDialogCalled(string SharedConnectionDataSource, string RegisteredName, string PracticeName, string DataBaseNameOrDataSetName) =>
			__Call<ApiKeyNPin>("MobileAboutDialogCalled", "SharedConnectionDataSource", SharedConnectionDataSource, "RegisteredName", RegisteredName,
				"PracticeName", PracticeName, "DataBaseNameOrDataSetName", DataBaseNameOrDataSetName);
		public bool IsServerReachableFromTheInternet(string SharedConnectionDataSource) =>
			__Call<bool>("IsServerReachableFromTheInternet", "SharedConnectionDataSource", SharedConnectionDataSource);
		public void UpdateServiceIfNeeded() => __Send("UpdateServiceIfNeeded");
		public string GetHostSpecGUID() => __Call<string>("GetHostSpecGUID");
		public string GetLocalIP() => __Call<string>("GetLocalIP");
		public string GetExternalIP() => __Call<string>("GetExternalIP");
		public int GetExternalPort() => __Call<int>("GetExternalPort");
		public bool SetExternalPort(int Port) => __Call<bool>("SetExternalPort", "Port", Port);
		public ApiKeyNCredential[] GetLoadedCredentials() => __Call<ApiKeyNCredential[]>("GetLoadedCredentials");
		public bool AddSharedCredential(ApiKeyNCredential credential) => __Call<bool>("AddSharedCredential", "credential", credential);
		public void GenerateApiKeysForPracticesInLoadedSharedCredentials() => __Send("GenerateApiKeysForPracticesInLoadedSharedCredentials");
	}

	public class Patient_Proxy : ServiceProxy, IPatient
	{
		public Patient_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Patient_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Patient_Proxy(Uri aUri) : base(aUri) { }
		public Patient_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Patient";

		public PrescribedMedicationInfo1[] GetMedications(string apiKey, int chartId) => __Call<PrescribedMedicationInfo1[]>("GetMedications", "apiKey", apiKey, "chartId", chartId);
		public AllergyInfo1[] GetAllergies(string apiKey, int chartId) => __Call<AllergyInfo1[]>("GetAllergies", "apiKey", apiKey, "chartId", chartId);
		public ProblemInfo1[] GetProblems(string apiKey, int chartId) => __Call<ProblemInfo1[]>("GetProblems", "apiKey", apiKey, "chartId", chartId);
		public ProcedureInfo1[] GetProcedures(string apiKey, int chartId) => __Call<ProcedureInfo1[]>("GetProcedures", "apiKey", apiKey, "chartId", chartId);
		public ChartInfo1 GetChart(string apiKey, int patientId, int chartId) =>
			__Call<ChartInfo1>("GetChart", "apiKey", apiKey, "patientId", patientId, "chartId", chartId);
		public VitalSignInfo1[] GetVitalSigns(string apiKey, int patientId, int chartId) =>
			__Call<VitalSignInfo1[]>("GetVitalSigns", "apiKey", apiKey, "patientId", patientId, "chartId", chartId);
		public void AddNote(string apiKey, int patientId, int chartId, PatientNoteInfo1 patientNote) =>
			__Send("AddNote", "apiKey", apiKey, "patientId", patientId, "chartId", chartId, "patientNote", patientNote);
		public PatientNoteInfo1[] GetNotes(string apiKey, int patientId, int chartId) =>
			__Call<PatientNoteInfo1[]>("GetNotes", "apiKey", apiKey, "patientId", patientId, "chartId", chartId);
		public PatientDetail1 GetPatientDetail(string apiKey, string chartID) => __Call<PatientDetail1>("GetPatientDetail", "apiKey", apiKey, "chartID", chartID);
		public string CreatePatient(string apiKey, PatientInfo1 basicPatientInfo) => __Call<string>("CreatePatient", "apiKey", apiKey, "basicPatientInfo", basicPatientInfo);
	}

	public class Practice_Proxy : ServiceProxy, IPractice
	{
		public Practice_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Practice_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Practice_Proxy(Uri aUri) : base(aUri) { }
		public Practice_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Practice";

		public PracticeInfo1[] GetPracticeList1(string apiKey) => __Call<PracticeInfo1[]>("GetPracticeList1", "apiKey", apiKey);
		public ProviderInfo1[] GetProviderList1(string apiKey, PracticeInfo1 practiceInfo) =>
			__Call<ProviderInfo1[]>("GetProviderList1", "apiKey", apiKey, "practiceInfo", practiceInfo);
		public PatientInfo1[] GetPatientList1(string apiKey, string lastName, string firstName, string dateOfBirth) =>
			__Call<PatientInfo1[]>("GetPatientList1", "apiKey", apiKey, "lastName", lastName, "firstName", firstName, "dateOfBirth", dateOfBirth);
		public MessageRecipientInfo1[] GetMessageRecipientList(string apiKey) => __Call<MessageRecipientInfo1[]>("GetMessageRecipientList", "apiKey", apiKey);
		public ResourceInfo1[] GetResourcesList1(string apiKey) => __Call<ResourceInfo1[]>("GetResourcesList1", "apiKey", apiKey);
		public FacilityInfo1[] GetFacilitiesList1(string apiKey) => __Call<FacilityInfo1[]>("GetFacilitiesList1", "apiKey", apiKey);
	}

	public class Provider_Proxy : ServiceProxy, IProvider
	{
		public Provider_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Provider_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Provider_Proxy(Uri aUri) : base(aUri) { }
		public Provider_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Provider";

		public MailboxFolderInfo1[] GetMailboxFoldersInfo(string apiKey, int providerId) =>
			__Call<MailboxFolderInfo1[]>("GetMailboxFoldersInfo", "apiKey", apiKey, "providerId", providerId);
		public FolderItemInfo1[] GetMailboxItems(string apiKey, MailboxFolderTypeEnum folderType) =>
			__Call<FolderItemInfo1[]>("GetMailboxItems", "apiKey", apiKey, "folderType", folderType);
		public MessageInfo1 GetMessage(string apiKey, long messageId) => __Call<MessageInfo1>("GetMessage", "apiKey", apiKey, "messageId", messageId);
		public void SendMessage(string apiKey, MessageInfo1 message) => __Send("SendMessage", "apiKey", apiKey, "message", message);
	}

	public class Schedule_Proxy : ServiceProxy, ISchedule
	{
		public Schedule_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Schedule_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Schedule_Proxy(Uri aUri) : base(aUri) { }
		public Schedule_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Schedule";

		public AppointmentInfo1[] GetAppointments1(string apiKey, ProviderInfo1[] providerInfos, ResourceInfo1[] resourecInfos, DateTime startDate, DateTime endDate) =>
			__Call<AppointmentInfo1[]>("GetAppointments1", "apiKey", apiKey, "providerInfos", providerInfos, "resourecInfos", resourecInfos,
				"startDate", startDate, "endDate", endDate);
		public AppointmentDetail1 GetAppointmentDetail1(string apiKey, int ApptID, bool CalculateBalance) =>
			__Call<AppointmentDetail1>("GetAppointmentDetail1", "apiKey", apiKey, "ApptID", ApptID, "CalculateBalance", CalculateBalance);
		public bool AddAppointment1(string apiKey, AppointmentInfo1 appointmentInfo) => __Call<bool>("AddAppointment1", "apiKey", apiKey, "appointmentInfo", appointmentInfo);
	}

	public class Medication_Proxy : ServiceProxy, IMedication
	{
		public Medication_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Medication_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Medication_Proxy(Uri aUri) : base(aUri) { }
		public Medication_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Medication";

		public MedicationInfo1[] Search(string apiKey, string searchString) => __Call<MedicationInfo1[]>("Search", "apiKey", apiKey, "searchString", searchString);
	}

	public class Terminology_Proxy : ServiceProxy, ITerminology
	{
		public Terminology_Proxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		public Terminology_Proxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		public Terminology_Proxy(Uri aUri) : base(aUri) { }
		public Terminology_Proxy(string aUrl) : base(aUrl) { }
		protected override string __GetInterfaceName() => "Terminology";

		public TerminologyInfo1[] SearchTerminology(string apiKey, string searchString, TerminologySearchTypeEnum searchType, TerminologyDomainEnum terminologyDomain, string chartID) =>
			__Call<TerminologyInfo1[]>("SearchTerminology", "apiKey", apiKey, "searchString", searchString, "searchType", searchType,
				"terminologyDomain", terminologyDomain, "chartID", chartID);
	}
}
