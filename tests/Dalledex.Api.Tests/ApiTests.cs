using System;
using System.Linq;
using Xunit;

namespace Dalledex.Api.Tests
{
	public class ApiTests : IDisposable
	{
		readonly MobileServer server = new MobileServer();
		readonly PracticeInfo1 practice = new PracticeInfo1 { PracticeId = 1 };

		public void Dispose() { server.Dispose(); }

		[Fact]
		public void SignInWithPasswordThenWithANewPin()
		{
			IAuthentication auth = CoAuthentication.Create(server.Url);
			Assert.Null(auth.Login1(MobileServer.Key, practice, "jdoe", "wrong"));
			Assert.Equal("Jane Doe", auth.Login1(MobileServer.Key, practice, "jdoe", "secret").Name);

			Assert.False(auth.PinIsSet1(MobileServer.Key, practice, "jdoe"));
			Assert.True(auth.CreatePin1(MobileServer.Key, practice, "jdoe", "0427"));
			Assert.True(auth.PinIsSet1(MobileServer.Key, practice, "jdoe"));
			Assert.Null(auth.ValidatePin1(MobileServer.Key, practice, "jdoe", "1111"));
			Assert.Equal("jdoe", auth.ValidatePin1(MobileServer.Key, practice, "jdoe", "0427").UserId);
		}

		[Fact]
		public void PracticeProviderAndPatientLists()
		{
			IPractice lists = CoPractice.Create(new Uri(server.Url));
			PracticeInfo1 only = Assert.Single(lists.GetPracticeList1(MobileServer.Key));
			Assert.Equal("Main Street Clinic", only.Name);

			Assert.Equal(new[] { "Doe", "Patel" }, lists.GetProviderList1(MobileServer.Key, only).Select(p => p.LastName));

			PatientInfo1 found = Assert.Single(lists.GetPatientList1(MobileServer.Key, "st", "", "1981-11-12"));
			Assert.Equal(102, found.ChartId);
			Assert.Equal(new DateTime(1981, 11, 12), found.DateOfBirth);
		}

		[Fact]
		public void AppointmentsOfAProviderOnADay()
		{
			ISchedule schedule = CoSchedule.Create(server.Url);
			AppointmentInfo1 seen = Assert.Single(schedule.GetAppointments1(MobileServer.Key, new[] { new ProviderInfo1 { ProviderId = 1 } }, new ResourceInfo1[0],
				new DateTime(2024, 5, 6), new DateTime(2024, 5, 7)));
			Assert.Equal("Ann Smith", seen.PatientName);
			Assert.Equal(AppointmentStatusEnum.Confirmed, seen.Status);
			Assert.Equal(new DateTime(2024, 5, 6, 9, 0, 0), seen.StartTime);

			AppointmentDetail1 detail = schedule.GetAppointmentDetail1(MobileServer.Key, 2, true);
			Assert.Equal("Stone", detail.Patient.LastName);
			Assert.Equal(AppointmentStatusEnum.CheckedIn_Waiting, detail.Appointment.Status);
		}

		[Fact]
		public void AllergiesOfAChart()
		{
			AllergyInfo1 allergy = Assert.Single(CoPatient.Create(server.Url).GetAllergies(MobileServer.Key, 102));
			Assert.Equal("Latex", allergy.Allergen);
			Assert.Equal("Hives", allergy.Reaction);
		}

		[Fact]
		public void AboutDialogOfAnInstallationNeverSetUpGivesNoKey()
		{
			Dalledex.CALVEZA.Api.API.SetNetworkSettings("127.0.0.1", server.Port);
			string key = "unchanged", pin = "unchanged";
			Assert.False(Dalledex.CALVEZA.Api.API.MobileAboutDialog_GotCalled("localhost", "Elm Street Clinic", "Elm Street Clinic", "ElmStreet", ref key, ref pin));
			Assert.Equal("unchanged", key);
			Assert.Equal("unchanged", pin);
		}
	}
}
