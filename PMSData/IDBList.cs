// Written for this tree from its callers (016 Database.vb) and its two implementations
// (010 SoltaLio.DBList, 011 MS17Data.DBList).
namespace PMSData
{
    /// <summary>The connection strings of a PMS's list of practices.</summary>
    public interface IDBList
    {
        string PracticeConnectionString { get; set; }
        string SharedConnectionString { get; set; }
    }
}
