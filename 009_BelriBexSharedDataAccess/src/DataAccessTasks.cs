/*
 * Static helpers that get a provider-specific IDataLayer from DataLayerFactory, either from a
 * DatabaseProvider value or from an existing connection, and use it to build connections, text
 * commands, adapters and XML readers. The string overloads chain: a connection string yields a
 * connection, then a command on it, then, for XML, a reader from that command. A second group
 * edits connection strings by removing properties that a provider's data layer reports as invalid.
 */
using System;
using System.Data;
using System.Xml;
using BelriBex.Shared.DataAccess.DataLayer;

namespace BelriBex.Shared.DataAccess
{
	public class DataAccessTasks
	{
		public static IDbConnection CreateDbConnection(string connectionString, DatabaseProvider dbProvider)
		{
			var dataLayer = DataLayerFactory.CreateDataLayer(dbProvider);
			IDbConnection cn = dataLayer.CreateDbConnection(connectionString);
			return cn;
		}

		public static IDbCommand CreateDbCommand(string commandText, string connectionString, DatabaseProvider dbProvider)
		{
			IDbConnection cn = CreateDbConnection(connectionString, dbProvider);
			return CreateDbCommand(commandText, cn);
		}

		public static IDbCommand CreateDbCommand(string commandText, IDbConnection dbConnection)
		{
			var cmd = dbConnection.CreateCommand();
			cmd.CommandText = commandText;
			// Commands are always created as plain text; stored procedures require changing
			// CommandType afterwards.
			cmd.CommandType = CommandType.Text;
			return cmd;
		}

		public static IDbDataAdapter CreateDataAdapter(DatabaseProvider dbProvider)
		{
			IDataLayer provider = DataLayerFactory.CreateDataLayer(dbProvider);
			var adapter = provider.CreateDataAdapter();
			return adapter;
		}

		public static IDbDataAdapter CreateDataAdapter(IDbCommand dbCommand)
		{
			// The layer is picked from the command's connection, and the command is not assigned
			// to the returned adapter.
			var dataLayer = DataLayerFactory.CreateDataLayer(dbCommand.Connection);
			var dataAdapter = dataLayer.CreateDataAdapter();
			return dataAdapter;
		}

		public static XmlReader CreateXmlReader(IDbCommand dbCommand)
		{
			var dataLayer = DataLayerFactory.CreateDataLayer(dbCommand.Connection);
			XmlReader reader = null;
			// Only layers that also implement IXmlReaderDataLayer can do this; any other layer
			// throws ArgumentException.
			if (dataLayer is IXmlReaderDataLayer)
			{
				reader = ((IXmlReaderDataLayer)dataLayer).CreateXmlReader(dbCommand);
			}
			else
			{
				throw new ArgumentException("DbCommand does not support creating an XmlReader");
			}
			return reader;
		}

		public static XmlReader CreateXmlReader(string cmdText, IDbConnection dbConnection)
		{
			var cmd = CreateDbCommand(cmdText, dbConnection);
			var rdr = CreateXmlReader(cmd);
			return rdr;
		}

		public static XmlReader CreateXmlReader(string commandText, string connectionString, DatabaseProvider dbProvider)
		{
			var cmd = CreateDbCommand(commandText, connectionString, dbProvider);
			var rdr = CreateXmlReader(cmd);
			return rdr;
		}

		public static IDataLayer CreateDataLayer(IDbCommand dbCommand)
		{
			var dataLayer = DataAccessTasks.CreateDataLayer(dbCommand.Connection);
			return dataLayer;
		}

		public static IDataLayer CreateDataLayer(IDbConnection dbConnection)
		{
			var dataLayer = DataLayer.DataLayerFactory.CreateDataLayer(dbConnection);
			return dataLayer;
		}

		public static IDataLayer CreateDataLayer(DatabaseProvider dbProvider)
		{
			var dataLayer = DataLayer.DataLayerFactory.CreateDataLayer(dbProvider);
			return dataLayer;
		}

		public static int GetMaxNumberOfQueriesPerOpenConnection(DatabaseProvider dbProvider)
		{
			// Returns -1 for None, and no data layer is created in that case.
			int retVal = -1;
			if (dbProvider != DatabaseProvider.None)
			{
				var dl = DataLayerFactory.CreateDataLayer(dbProvider);
				retVal = dl.MaxQueriesPerOpenConnection;
			}
			return retVal;
		}

		public static string RemoveConnectionStringProperty(string connString, string prop)
		{
			// Appending ';' gives IndexOf a terminator, so the output always ends with ';'.
			// Example: 'Server=a;Timeout=5;User=b' with 'Timeout' gives start 9 and end 19,
			// producing 'Server=a;User=b;'.
			var cleanedConn = connString.EndsWith(";") ? connString : connString + ";";

			if (cleanedConn != null)
			{
				var propToCheck = prop + "=";
				if (cleanedConn.Contains(propToCheck))
				{
					// Only the first occurrence is removed.
					var start = cleanedConn.IndexOf(propToCheck);
					var end = cleanedConn.IndexOf(';', start) + 1;
					cleanedConn = cleanedConn.Remove(start, end - start);
				}
			}

			return cleanedConn;
		}

		public static string RemoveConnectionStringProperty_CaseInsensitive(string connString, string prop)
		{
			var cleanedConn = connString.EndsWith(";") ? connString : connString + ";";
			cleanedConn = cleanedConn.ToUpper();
			var retVal = connString;

			if (cleanedConn != null)
			{
				var propToCheck = prop.ToUpper() + "=";
				if (cleanedConn.Contains(propToCheck))
				{
					// Positions are found in the upper-cased copy but applied to the original, so
					// the text that remains keeps its case and gains no ';'. Math.Min clamps a
					// final property that has no ';': 'a=1;Pwd=x' with 'pwd' gives end 10, clamped
					// to 9, producing 'a=1;'.
					var start = cleanedConn.IndexOf(propToCheck);
					var end = cleanedConn.IndexOf(';', start) + 1;
					retVal = connString.Remove(start, Math.Min(end, connString.Length) - start);
				}
			}

			return retVal;
		}

		public static string CleanUpConnectionString(string connString, DatabaseProvider dbProvider)
		{
			var retVal = connString;
			if (dbProvider != DatabaseProvider.None)
			{
				var dl = DataLayerFactory.CreateDataLayer(dbProvider);
				// The names come from the original string and each is removed case-sensitively, so
				// the result ends with ';' whenever the list is non-empty.
				var propsToRemove = dl.GetInvalidConnectionStringProperties(connString);
				foreach (var prop in propsToRemove)
				{
					retVal = RemoveConnectionStringProperty(retVal, prop);
				}
			}
			return retVal;
		}
	}
}
