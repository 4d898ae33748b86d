using System.Data;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// The reads of the 271 formatters from the practice database, through the connection string
	/// and provider of DataAccessInitializer.
	/// </summary>
	public class Edi271DataAccess : BelriBexDataAccess
	{
		/// <summary>
		/// Every code description (CodeListID, Code, Description), by the stored procedure
		/// edi_SelectEdiCodeDescriptions. The reader closes its connection when it is closed.
		/// </summary>
		public NullableDataReader SelectEdiCodeDescriptions()
		{
			IDbCommand command = DataAccessTasks.CreateDbCommand("edi_SelectEdiCodeDescriptions",
				DataAccessInitializer.PracticeDBConnectionString, DataAccessInitializer.DatabaseProvider);
			DataReaderCommand readerCommand = new DataReaderCommand(command);
			readerCommand.CommandType = CommandType.StoredProcedure;
			readerCommand.Execute();
			return new NullableDataReader(readerCommand.DataReader);
		}
	}
}
