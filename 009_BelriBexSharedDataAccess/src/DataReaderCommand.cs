using System.Data;

namespace BelriBex.Shared.DataAccess
{
	/// <summary>
	/// A command run for a data reader: parameters come from the data layer of the command's
	/// connection, and Execute opens the connection, which closes with the reader.
	/// </summary>
	public class DataReaderCommand
	{
		private readonly IDbCommand _command;

		public DataReaderCommand(IDbCommand command)
		{
			_command = command;
		}

		public CommandType CommandType
		{
			get { return _command.CommandType; }
			set { _command.CommandType = value; }
		}

		public IDataReader DataReader { get; private set; }

		public IDbDataParameter CreateParameter(ParameterDirection direction, BelriBexDbType dbType, string parameterName, object value)
		{
			return DataAccessTasks.CreateDataLayer(_command).CreateParameter(new BelriBexParameterRequest(direction, dbType, parameterName, value));
		}

		public void AddParameters(params IDbDataParameter[] parameters)
		{
			foreach (IDbDataParameter parameter in parameters)
				_command.Parameters.Add(parameter);
		}

		public void Execute()
		{
			if (_command.Connection.State != ConnectionState.Open)
				_command.Connection.Open();
			DataReader = _command.ExecuteReader(CommandBehavior.CloseConnection);
		}
	}
}
