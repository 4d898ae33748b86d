using BelriBex.Common;
using BelriBex.Common.DataSets;

namespace HL7.DataLayer.SqlServerDL
{
    /// <summary>
    /// The mapping tables of the shared database (HL7Smack, HL7SmackSettings), read and written
    /// through the shared connection of the CSqlServer that last set itself as Parent.
    /// </summary>
    public class CSharedData
    {
        private static CSharedData instance;

        public CSqlServer Parent;

        private CSharedData()
        {
        }

        public static CSharedData GetSharedData()
        {
            if (instance == null)
                instance = new CSharedData();
            return instance;
        }

        /// <summary>The field sizes of one library.</summary>
        public SharedDb.HL7SmackSettingsDataTable GetSmackSettings(eLibraries library)
        {
            SharedDb.HL7SmackSettingsDataTable settings = new SharedDb.HL7SmackSettingsDataTable();
            Parent.Fill(settings, Parent.sqlSharedConnection, "SELECT Library, PracticePartnerSize, WelnenixSize, MedisoftSize FROM HL7SmackSettings " +
                "WHERE Library = @Library", "@Library", library.ToString());
            return settings;
        }

        /// <summary>
        /// The mapped values of one library. The table keeps no product: a shared database serves
        /// one core product, so coreProduct selects nothing here.
        /// </summary>
        public SharedDb.HL7SmackDataTable GetSmackValue(eLibraries library, EProducts coreProduct)
        {
            SharedDb.HL7SmackDataTable values = new SharedDb.HL7SmackDataTable();
            Parent.Fill(values, Parent.sqlSharedConnection, "SELECT Library, CoreValue, EMRValue FROM HL7Smack WHERE Library = @Library",
                "@Library", library.ToString());
            return values;
        }

        /// <summary>Stores the EMR value of a core value, replacing the one stored before.</summary>
        public void SetSmackValue(string coreValue, string eMRValue, eLibraries library)
        {
            if (Parent.NonQuery(Parent.sqlSharedConnection, "UPDATE HL7Smack SET EMRValue = @EMRValue WHERE Library = @Library AND CoreValue = @CoreValue",
                "@EMRValue", eMRValue, "@Library", library.ToString(), "@CoreValue", coreValue) == 0)
                Parent.NonQuery(Parent.sqlSharedConnection, "INSERT INTO HL7Smack (Library, CoreValue, EMRValue) VALUES (@Library, @CoreValue, @EMRValue)",
                    "@Library", library.ToString(), "@CoreValue", coreValue, "@EMRValue", eMRValue);
        }
    }
}
