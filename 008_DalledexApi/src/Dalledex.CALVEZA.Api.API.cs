using System;
using Dalledex.Api;

namespace Dalledex.CALVEZA.Api
{
	/// <summary>
	/// The calls 020 CALVEZAConnect makes, mapped onto the IMSLSpecific service of the mobile API server.
	/// SetNetworkSettings must come first: it points the calls at the server's internal channel.
	/// </summary>
	public static class API
	{
		static IMSLSpecific service;

		public static void SetNetworkSettings(string ip, int port)
		{
			service = CoCALVEZASpecific.Create(new UriBuilder("tcp", ip, port, "bin").Uri);
		}

		/// <summary>Fills the user's API key and PIN; false when the server gives none.</summary>
		public static bool MobileAboutDialog_GotCalled(string SharedConnectionDataSource, string RegisteredName, string PracticeName,
			string DataBaseNameOrDataSetName, ref string UserApiKey, ref string UserPin)
		{
			ApiKeyNPin keyAndPin = service.MobileAboutDialogCalled(SharedConnectionDataSource, RegisteredName, PracticeName, DataBaseNameOrDataSetName);
			if (keyAndPin == null || string.IsNullOrEmpty(keyAndPin.ApiKey))
				return false;
			UserApiKey = keyAndPin.ApiKey;
			UserPin = keyAndPin.Pin;
			return true;
		}

		public static bool ProductSetupCompleted_PriorUserLogin(string SharedConnectionDataSource, string RegisteredName) =>
			service.ProductSetupCompleted(SharedConnectionDataSource, RegisteredName);

		public static bool PracticeName_ChangeOccured(string SharedConnectionDataSource, string NewPracticeName, string DataBaseNameOrDataSetName) =>
			service.PracticeNameChangeOccured(SharedConnectionDataSource, NewPracticeName, DataBaseNameOrDataSetName);

		public static bool IsServerReachableFromTheInternet(string SharedConnectionDataSource) =>
			service.IsServerReachableFromTheInternet(SharedConnectionDataSource);

		public static void UpdateServiceIfNeeded() => service.UpdateServiceIfNeeded();
	}
}
