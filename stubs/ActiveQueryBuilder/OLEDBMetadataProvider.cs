// Stand-in for ActiveQueryBuilder's OLEDBMetadataProvider: reads the table and column names of
// the database behind Connection for QueryBuilder.RefreshMetadata. Written for this program from
// its callers. Connection takes any ADO.NET connection; the callers give an OleDbConnection.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace ActiveDatabaseSoftware.ActiveQueryBuilder
{
    public class OLEDBMetadataProvider : IDisposable
    {
        public DbConnection Connection { get; set; }

        /// <summary>Table name to its column names in column order, from the connection's
        /// "Columns" schema collection. A closed connection is opened and closed again.</summary>
        internal Dictionary<string, List<string>> LoadColumns()
        {
            var tables = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
            bool open = Connection.State == ConnectionState.Open;
            if (!open)
                Connection.Open();
            try
            {
                DataView columns = Connection.GetSchema("Columns").DefaultView;
                columns.Sort = "TABLE_NAME, ORDINAL_POSITION";
                foreach (DataRowView column in columns)
                {
                    string table = column["TABLE_NAME"].ToString();
                    if (!tables.ContainsKey(table))
                        tables.Add(table, new List<string>());
                    tables[table].Add(column["COLUMN_NAME"].ToString());
                }
            }
            finally
            {
                if (!open)
                    Connection.Close();
            }
            return tables;
        }

        public void Disconnect()
        {
            if (Connection != null)
                Connection.Close();
        }

        public void Dispose()
        {
            Disconnect();
        }
    }
}
