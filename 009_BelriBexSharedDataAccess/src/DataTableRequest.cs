namespace BelriBex.Shared.DataAccess
{
	/// <summary>
	/// A paged fill of one DataTable: MaxRecords of 0 fills every row from StartRecord on.
	/// </summary>
	public class DataTableRequest
	{
		public int StartRecord { get; set; }
		public int MaxRecords { get; set; }
	}
}
