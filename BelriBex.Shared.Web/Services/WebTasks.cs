using System;
using BelriBex.Common;
using BelriBex.Common.Utilities;

namespace BelriBex.Shared.Web.Services
{
	/// <summary>
	/// Calls to the product's web services.
	/// </summary>
	public static class WebTasks
	{
		/// <summary>
		/// Asks the service-approval web service (ApplicationSettings.ServiceApprovalWebService)
		/// whether the practice with this tax ID is approved. The request is posted as
		/// "TaxID=..&amp;WebTools=True|False&amp;ProductType=MEDISOFT|WELNENIX"; the reply is the
		/// name of a ServiceApprovalStatus member. 007 ClaimsManager.GetAuthenticationStatus passes
		/// webTools = true (the claims web tools). A service that cannot be reached, or a reply with
		/// an error status, throws the WebException.
		/// </summary>
		public static ServiceApprovalStatus GetServiceApproval(string taxId, bool webTools, eProductType productType)
		{
			HttpWebRequestInitializer request = new HttpWebRequestInitializer();
			request.Url = ApplicationSettings.appSettings().ServiceApprovalWebService;
			request.Content = "TaxID=" + Uri.EscapeDataString(taxId ?? string.Empty) + "&WebTools=" + webTools + "&ProductType=" + productType;
			string reply = HttpWebRequestTasks.Post(request);
			return (ServiceApprovalStatus)Enum.Parse(typeof(ServiceApprovalStatus), reply.Trim());
		}
	}
}
