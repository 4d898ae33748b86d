/*
 * Per-provider contract that DataAccessTasks gets from DataLayerFactory. It creates connections,
 * adapters and parameters, and fills DataSets and DataTables, returning the added row count
 * through an out parameter. It also reports how many queries one open connection may run (read
 * only for non-None providers) and clears pools. Finally, it lists connection-string property
 * names that CleanUpConnectionString strips with a case-sensitive match.
 */
using System.Collections.Generic;
using System.Data;

namespace BelriBex.Shared.DataAccess
{
    public interface IDataLayer
    {
        //IDbConnection
        IDbConnection CreateDbConnection(string connectionString);

        //IDbDataAdapter
        IDbDataAdapter CreateDataAdapter();

        //IDbDataParameter
        IDbDataParameter CreateParameter(BelriBexParameterRequest parameterRequest);

        //DataSet
        DataSet FillDataSet(IDbCommand selectCmd, out int rowsAdded);
        DataSet FillDataSet(IDbCommand selectCmd, DataSetRequest request, out int rowsAdded);

        //DataTable
        DataTable FillDataTable(IDbCommand selectCmd, out int rowsAdded);
        DataTable FillDataTable(IDbCommand selectCmd, DataTableRequest request, out int rowsAdded);

        //Query Batching
        int MaxQueriesPerOpenConnection { get; }

        //Connection pooling
        void ClearConnectionPool(string connectionString);
        void ClearConnectionPool(IDbConnection cn);

        //Cleanup connection string
        IList<string> GetInvalidConnectionStringProperties(string connString);
    }
}
