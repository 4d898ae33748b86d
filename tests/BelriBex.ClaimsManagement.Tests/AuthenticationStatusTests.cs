using System;
using System.Net;
using System.Net.Sockets;
using BelriBex.ClaimsManagement.Initializers;
using BelriBex.Common;
using BelriBex.Common.Utilities;
using ServiceApproval;
using Xunit;

namespace BelriBex.ClaimsManagement.Tests
{
	// A host sets the claims-management initializer (application and practice tax ID) and asks
	// ClaimsManager whether the practice may use the claims web tools; the service-approval
	// stand-in enrols no practice and refuses a request without a tax ID.
	public class AuthenticationStatusTests : IDisposable
	{
		private readonly ClaimsManager _manager;

		public AuthenticationStatusTests()
		{
			// The initializer first: it names the product (Framework) the settings are read for.
			ClaimsManagementInitializer initializer = new ClaimsManagementInitializer("Welnenix", "123456789") { PracticeTaxID = "123456789" };
			_manager = new ClaimsManager();
			_manager.ClaimsManagementInit = initializer;
		}

		public void Dispose()
		{
			_manager.Dispose();
			BelriBexInitializer.GetInitializer().CleanUpYourJunk();
		}

		[Fact]
		public void APracticeIsNotApprovedByTheService()
		{
			int port = FreePort();
			ApplicationSettings.appSettings().ServiceApprovalWebService = "http://127.0.0.1:" + port + "/";
			using (new ApprovalService(port))
			{
				int status = _manager.GetAuthenticationStatus();

				Assert.False(_manager.HasError, _manager.Error.ErrorMessage);
				Assert.Equal((int)ServiceApprovalStatus.EDI_SAS_NOT_ENROLLED, status);
			}
		}

		[Fact]
		public void WithTheServiceDownTheStatusIsMinusOneWithAnError()
		{
			ApplicationSettings.appSettings().ServiceApprovalWebService = "http://127.0.0.1:" + FreePort() + "/";

			int status = _manager.GetAuthenticationStatus();

			Assert.Equal(-1, status);
			Assert.True(_manager.HasError);
			Assert.Equal("Error occurred while retrieving Service Approval Status", _manager.Error.ErrorMessage);
		}

		private static int FreePort()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			return port;
		}
	}
}
