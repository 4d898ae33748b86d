using System.Data;

namespace BelriBex.Common.DataSets
{
    /// <summary>
    /// A patient's demographics, as the HL7 data layer fills them from the practice database.
    /// </summary>
    public class Patient : DataSet
    {
        public Patient()
        {
            DataSetName = "Patient";
        }
    }
}
