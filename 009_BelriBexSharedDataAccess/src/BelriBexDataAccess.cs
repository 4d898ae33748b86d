namespace BelriBex.Shared.DataAccess
{
	/// <summary>
	/// Base of the data-access classes: the connection strings and provider they work with.
	/// </summary>
	public abstract class BelriBexDataAccess
	{
		public DataAccessInitializer DataAccessInitializer { get; set; }
	}
}
