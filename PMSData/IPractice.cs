// Written for this tree from its callers (016 Database.vb and Database.Connections.vb) and its two
// implementations (010 SoltaLio.Practice, 011 MS17Data.Practice).
using System.Data;

namespace PMSData
{
    /// <summary>A PMS practice database: its connection strings, its schema catalogue and the
    /// column layouts of its receiver, claim and charge queries.</summary>
    public interface IPractice
    {
        string PracticeConnectionString { get; set; }
        string SharedConnectionString { get; set; }
        /// <summary>The prefix of a named parameter in this PMS's SQL.</summary>
        string ParameterDelimiter { get; }
        IdbSchema Schema { get; }
        DataTable ReceiverSchemaTable();
        DataTable ClaimSchemaTable();
        DataTable ChargeSchemaTable();
        void CloseCache();
    }
}
