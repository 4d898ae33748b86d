// Written for this tree from its callers (016 Database.Connections.vb) and its two implementations
// (010 SoltaLio.dbSchema, 011 MS17Data.dbSchema).
using System.Collections.Generic;
using System.Data;

namespace PMSData
{
    /// <summary>A PMS's schema catalogue: bands, the tables of a band, the columns of a table's
    /// query.</summary>
    public interface IdbSchema
    {
        /// <summary>Band name to band code.</summary>
        Dictionary<string, string> GetBands();
        /// <summary>Table name to { query, data type, description, filter }.</summary>
        Dictionary<string, string[]> GetTables(string bandName);
        /// <summary>One row per output column of the query, read from the practice database.</summary>
        DataTable GetColumns(string tableName, string sqlString, string connString);
        /// <summary>The tables whose columns are user-defined fields rather than a query's.</summary>
        List<string> CustomTableNames { get; }
    }
}
