/*
 * Extends the ADO.NET adapter interfaces with Fill overloads that take a DataTable, a named source
 * table, or a start record and record count.
 */
using System.Data;

namespace BelriBex.Shared.DataAccess.DataLayer.Advantage {
    public interface IAdvantageDataAdapter : IDbDataAdapter, IDataAdapter {
        int Fill(DataTable dt);
        int Fill(DataSet ds, string srcTable);
        int Fill(int startRecord, int maxRecords, params DataTable[] dataTables);
        int Fill(DataSet ds, int startRecord, int maxRecords, string srcTable);
    }
}
