using System;
using System.Data;
using System.Data.SqlClient;
using BelriBex.Shared.DataAccess.DataLayer.SqlServer;

namespace BelriBex.Shared.DataAccess.DataLayer
{
	/// <summary>
	/// Picks the data layer of a provider, by enum value or by the type of an existing connection.
	/// </summary>
	public static class DataLayerFactory
	{
		public static IDataLayer CreateDataLayer(DatabaseProvider dbProvider)
		{
			switch (dbProvider)
			{
				case DatabaseProvider.SqlServer:
					return new SqlServerDataLayer();
				default:
					throw new NotSupportedException(string.Format("No data layer for database provider {0}", dbProvider));
			}
		}

		public static IDataLayer CreateDataLayer(IDbConnection dbConnection)
		{
			if (dbConnection is SqlConnection)
				return new SqlServerDataLayer();
			throw new NotSupportedException(string.Format("No data layer for connection type {0}", dbConnection.GetType().FullName));
		}
	}
}
