using System;

namespace Dalledex.Api
{
	// The complex types the service interfaces and the activators name. Each travels in a message as its
	// type name and its properties by name; the activator beside it builds the empty instance a reader fills.

	public class UserInfo1 { public string UserId { get; set; } public string Name { get; set; } public int ProviderId { get; set; } }

	public class AddressInfo1 { public string Street { get; set; } public string City { get; set; } public string State { get; set; } public string Zip { get; set; } }

	/// <summary>Names a practice for the sign-in and lookup calls; DataBase is its database or data set.</summary>
	public class PracticeInfo1 : IPracticeInfo1 { public int PracticeId { get; set; } public string Name { get; set; } public string DataBase { get; set; } }

	public class ProviderInfo1 : IProviderInfo1 { public int ProviderId { get; set; } public string FirstName { get; set; } public string LastName { get; set; } }

	public class PatientInfo1 : IPatientInfo1
	{
		public int PatientId { get; set; }
		public int ChartId { get; set; }
		public string FirstName { get; set; }
		public string LastName { get; set; }
		public DateTime DateOfBirth { get; set; }
	}

	public class PatientBillingInfo1 { public decimal Balance { get; set; } }

	public class PatientDetail1
	{
		public PatientInfo1 Patient { get; set; }
		public AddressInfo1 Address { get; set; }
		public string Phone { get; set; }
		public PatientBillingInfo1 Billing { get; set; }
	}

	public class AppointmentInfo1
	{
		public int AppointmentId { get; set; }
		public int PatientId { get; set; }
		public string PatientName { get; set; }
		public int ProviderId { get; set; }
		public int ResourceId { get; set; }
		public DateTime StartTime { get; set; }
		public DateTime EndTime { get; set; }
		public AppointmentStatusEnum Status { get; set; }
		public string Reason { get; set; }
	}

	public class AppointmentColor1 { public string Name { get; set; } }

	public class AppointmentDetail1
	{
		public AppointmentInfo1 Appointment { get; set; }
		public PatientInfo1 Patient { get; set; }
		public decimal Balance { get; set; }
		public AppointmentColor1 Color { get; set; }
	}

	public class BillingDetail1 { public string Code { get; set; } public int Units { get; set; } public decimal Fee { get; set; } }

	public class BillingPost1 { public int AppointmentId { get; set; } public BillingDetail1[] Details { get; set; } }

	public class FacilityInfo1 { public int FacilityId { get; set; } public string Name { get; set; } }

	public class ResourceInfo1 { public int ResourceId { get; set; } public string Name { get; set; } }

	public class MedicationInfo1 { public int MedicationId { get; set; } public string Name { get; set; } }

	public class PrescribedMedicationInfo1 { public string Name { get; set; } public string Sig { get; set; } public DateTime StartDate { get; set; } }

	public class AllergyInfo1 { public string Allergen { get; set; } public string Reaction { get; set; } }

	public class ProblemInfo1 { public string Code { get; set; } public string Description { get; set; } }

	public class ProcedureInfo1 { public string Code { get; set; } public string Description { get; set; } public DateTime Date { get; set; } }

	public class ChartInfo1 { public int ChartId { get; set; } public int PatientId { get; set; } public string PatientName { get; set; } }

	public class VitalSignInfo1 { public string Name { get; set; } public string Value { get; set; } public DateTime Date { get; set; } }

	public class PatientNoteInfo1 { public int NoteId { get; set; } public DateTime Date { get; set; } public string Author { get; set; } public string Text { get; set; } }

	public class TerminologyInfo1 { public string Code { get; set; } public string Description { get; set; } public TerminologyTypeEnum Type { get; set; } }

	public class MailboxFolderInfo1 { public MailboxFolderTypeEnum FolderType { get; set; } public int ItemCount { get; set; } }

	public class FolderItemInfo1 { public long MessageId { get; set; } public string Subject { get; set; } public string From { get; set; } public DateTime Date { get; set; } }

	public class MessageInfo1
	{
		public long MessageId { get; set; }
		public MessageCategoryEnum Category { get; set; }
		public MessageSendTypeEnum SendType { get; set; }
		public string From { get; set; }
		public string To { get; set; }
		public string Subject { get; set; }
		public string Body { get; set; }
		public DateTime Date { get; set; }
	}

	public class MessageRecipientInfo1 { public string RecipientId { get; set; } public string Name { get; set; } }

	public class PerformingCenterInfo1 { public string Name { get; set; } }

	public class ResultDetailInfo1 { public string Name { get; set; } public string Value { get; set; } public PerformingCenterInfo1 PerformingCenter { get; set; } }

	/// <summary>What MobileAboutDialogCalled gives out: the user's API key and PIN for the mobile app.</summary>
	public class ApiKeyNPin { public string ApiKey { get; set; } public string Pin { get; set; } }

	/// <summary>A shared credential the server holds: an installation's registered name, data source and API key.</summary>
	public class ApiKeyNCredential { public string ApiKey { get; set; } public string RegisteredName { get; set; } public string SharedConnectionDataSource { get; set; } }

	// The interfaces that PatientInfo1_Activator, PracticeInfo1_Activator and ProviderInfo1_Activator register under.
	public interface IPatientInfo1 { }
	public interface IPracticeInfo1 { }
	public interface IProviderInfo1 { }

	public static class InterfaceGuids
	{
		public static readonly Guid IPatientInfo1_Guid = new Guid("6f1c2a10-5b7e-4d3a-9c41-0a8e2f7d1b01");
		public static readonly Guid IPracticeInfo1_Guid = new Guid("6f1c2a10-5b7e-4d3a-9c41-0a8e2f7d1b02");
		public static readonly Guid IProviderInfo1_Guid = new Guid("6f1c2a10-5b7e-4d3a-9c41-0a8e2f7d1b03");
	}
}
