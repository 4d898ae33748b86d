// MS17Data.Practice, missing from the tree, written after its SQL Server twin SoltaLio.Practice
// (010 Practice.vb): the practice connection strings and the column layouts of the receiver,
// claim and charge queries, read over OLE DB from the Advantage practice database.
using System.Data;
using System.Data.OleDb;
using PMSData;

namespace MS17Data
{
    public class Practice : IPractice
    {
        private dbSchema mdbSchema;

        public Practice()
        {
            PracticeConnectionString = "";
            SharedConnectionString = "";
        }

        public string PracticeConnectionString { get; set; }

        /// <summary>Only stored and returned.</summary>
        public string SharedConnectionString { get; set; }

        /// <summary>Advantage SQL names its parameters ":name".</summary>
        public string ParameterDelimiter
        {
            get { return ":"; }
        }

        /// <summary>Created on first read; later reads return the same instance.</summary>
        public IdbSchema Schema
        {
            get
            {
                if (mdbSchema == null)
                    mdbSchema = new dbSchema();
                return mdbSchema;
            }
        }

        /// <summary>Nothing is cached: each call opens and closes its own connection.</summary>
        public void CloseCache()
        {
        }

        public DataTable ReceiverSchemaTable()
        {
            return QuerySchemaTable(My.Resources.Resources.SQLReceiver);
        }

        public DataTable ClaimSchemaTable()
        {
            return QuerySchemaTable(My.Resources.Resources.SQLClaim);
        }

        public DataTable ChargeSchemaTable()
        {
            return QuerySchemaTable(My.Resources.Resources.SQLCharge);
        }

        // One row per result column of the query, in query order; no data rows are read.
        private DataTable QuerySchemaTable(string sql)
        {
            using (var connection = new OleDbConnection(PracticeConnectionString))
            using (var command = new OleDbCommand(sql, connection))
            {
                connection.Open();
                using (IDataReader reader = command.ExecuteReader(CommandBehavior.SchemaOnly))
                    return reader.GetSchemaTable();
            }
        }
    }
}
