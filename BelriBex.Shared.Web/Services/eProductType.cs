namespace BelriBex.Shared.Web.Services
{
	/// <summary>
	/// The practice-management product a service approval is asked for. 007 ClaimsManager picks it
	/// from the shared initializer's ApplicationID ("Medisoft", "Welnenix").
	/// </summary>
	public enum eProductType
	{
		MEDISOFT,
		WELNENIX
	}
}
