using System.Data;

namespace BelriBex.Common.DataSets
{
    /// <summary>
    /// An appointment, as the HL7 data layer fills it from the practice database.
    /// </summary>
    public class Appointment : DataSet
    {
        public Appointment()
        {
            DataSetName = "Appointment";
        }
    }
}
