using System;
using System.Data;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi.Edi270
{
	/// <summary>
	/// The practice database reads and writes of the 270 classes (Edi270MessageData,
	/// Edi270EntityFactory, Edi270TransactionProcessor).
	/// </summary>
	internal class Edi270DataAccess : EdiProcessorDataAccess
	{
		public Edi270DataAccess(DataAccessInitializer dataAccessInitializer)
		{
			DataAccessInitializer = dataAccessInitializer;
		}

		/// <summary>
		/// Runs SQL on the practice database and returns its reader, which closes the connection
		/// when it is closed. The values are given in pairs: @name, value.
		/// </summary>
		public NullableDataReader ExecuteReader(string sql, params object[] parameters)
		{
			DatabaseProvider provider = DataAccessInitializer.DatabaseProvider;
			string connectionString = DataAccessTasks.CleanUpConnectionString(DataAccessInitializer.PracticeDBConnectionString, provider);

			DataReaderCommand command = new DataReaderCommand(DataAccessTasks.CreateDbCommand(sql, connectionString, provider));
			command.CommandType = CommandType.Text;
			for (int i = 0; i < parameters.Length; i += 2)
			{
				object value = parameters[i + 1];
				BelriBexDbType type = value is int ? BelriBexDbType.Int32 : value is DateTime ? BelriBexDbType.DateTime : BelriBexDbType.String;
				command.AddParameters(command.CreateParameter(ParameterDirection.Input, type, (string)parameters[i], value));
			}
			command.Execute();
			return new NullableDataReader(command.DataReader);
		}
	}
}
