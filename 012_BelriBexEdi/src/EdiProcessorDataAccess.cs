using System.Data.SqlClient;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Edi
{
    /// <summary>
    /// Adds no members of its own; everything comes from BelriBexDataAccess.
    /// </summary>
    public class EdiProcessorDataAccess : BelriBexDataAccess
    {
        public EdiProcessorDataAccess()
        {

        }
    }
}
