// MS17Data.DBList, missing from the tree, written after its twin SoltaLio.DBList (010 DBList.vb):
// the connection strings of the practice list.
using PMSData;

namespace MS17Data
{
    public class DBList : IDBList
    {
        public DBList()
        {
            PracticeConnectionString = "";
            SharedConnectionString = "";
        }

        public string PracticeConnectionString { get; set; }
        public string SharedConnectionString { get; set; }
    }
}
