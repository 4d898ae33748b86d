using BelriBex.Common.DataSets;

namespace BelriBex.Common
{
    /// <summary>
    /// Applies updates to the library mapping table and returns the resulting table.
    /// </summary>
    public delegate SharedDb.HL7SmackDataTable UpdateSmackTableDelegate(UpdateSmackTableEventArgs updates);
}
