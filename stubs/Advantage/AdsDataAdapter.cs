// Stand-in for the Advantage .NET Data Provider's AdsDataAdapter: fills DataSets and DataTables from an
// AdsCommand; the filling itself is the .NET DbDataAdapter's. Written for this program.
using System.Data.Common;

namespace Advantage.Data.Provider
{
    public sealed class AdsDataAdapter : DbDataAdapter
    {
        public AdsDataAdapter()
        {
        }

        public AdsDataAdapter(AdsCommand selectCommand)
        {
            SelectCommand = selectCommand;
        }

        public AdsDataAdapter(string selectCommandText, AdsConnection connection)
            : this(new AdsCommand(selectCommandText, connection))
        {
        }
    }
}
