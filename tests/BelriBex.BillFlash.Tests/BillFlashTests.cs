using System;
using System.Net;
using System.Net.Sockets;
using BelriBex.BillFlash.Properties;
using Xunit;

namespace BelriBex.BillFlash.Tests
{
	// The COM class BillFlash against the billing-service stand-in, started in the test process on a
	// free port; the URL settings point the live and the new development site at it. The stand-in
	// enrols no one and takes no payment: each test enrols its user and pays through the stand-in's
	// test-only calls.
	public class BillFlashTests : IDisposable
	{
		private readonly BillFlashService.Server _service;

		public BillFlashTests()
		{
			TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			_service = new BillFlashService.Server(port);
			Settings.Default.LiveBillFlashUrl = "http://127.0.0.1:" + port + "/live/BillFlashService.asmx";
			Settings.Default.NewDevBillFlashUrl = "http://127.0.0.1:" + port + "/newdev/BillFlashService.asmx";
		}

		public void Dispose()
		{
			_service.Dispose();
		}

		[Fact]
		public void AnEnrolledUserSignsIn()
		{
			_service.Enroll("mainst", "secret");
			BillFlash billFlash = new BillFlash();

			Assert.True(billFlash.SignInToBillFlash("mainst", "secret"), billFlash.BFError);
		}

		[Fact]
		public void AWrongPasswordIsRefused()
		{
			_service.Enroll("mainst", "secret");
			BillFlash billFlash = new BillFlash();

			Assert.False(billFlash.SignInToBillFlash("mainst", "secret7"));
			Assert.Equal("BillFlash refused the sign-in of mainst: the user is not enrolled or the password is wrong.", billFlash.BFError);
		}

		[Fact]
		public void AnEPayTokenStaysUnpaidUntilThePayerPays()
		{
			_service.Enroll("mainst", "secret");
			BillFlash billFlash = new BillFlash { UseNewDevBillFlashSite = true };
			string shown = null;
			billFlash.OnShowInBrowserRequested += url => { shown = url; return true; };

			string token = billFlash.ePayBillFlash2("mainst", "secret", "Main Street Clinic", "1 Main St", "Springfield", "IL", "62701",
				"A100", 125f, "2024-03-01", false);

			Assert.NotEqual(string.Empty, token);
			Assert.EndsWith("/newdev/ePay.aspx?token=" + token, shown);
			IPayTokenResult unpaid = billFlash.ePayBillFlash2_Result(token);
			Assert.Equal(0, unpaid.status);
			Assert.Equal("Unpaid", unpaid.description);
			string confirmation = _service.Pay(token, "CreditCard", "VISA");
			IPayTokenResult paid = billFlash.ePayBillFlash2_Result(token);
			Assert.Equal(1, paid.status);
			Assert.Equal(125f, paid.amount);
			Assert.Equal("A100", paid.account_no);
			Assert.Equal(confirmation, paid.confirmation_id);
			Assert.Equal(token, paid.token);
		}
	}
}
