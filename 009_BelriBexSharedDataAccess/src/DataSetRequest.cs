namespace BelriBex.Shared.DataAccess
{
	/// <summary>
	/// A paged fill of a DataSet into the table named SourceTable.
	/// </summary>
	public class DataSetRequest : DataTableRequest
	{
		public DataSetRequest()
		{
			SourceTable = "Table";
		}

		public string SourceTable { get; set; }
	}
}
