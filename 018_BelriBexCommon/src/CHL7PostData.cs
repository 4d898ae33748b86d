using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// One charge received over HL7 (a DFT message), as it is posted to the practice database.
    /// Public fields, so that a field can be handed on by reference.
    /// </summary>
    [ComVisible(false)]
    public class CHL7PostData
    {
        public string szChartNumber;
        public string szLastName;
        public string szFirstName;
        public string szHL7ID;
        public string szProvider;
        public string szTranCode;
        public string szMod1;
        public string szMod2;
        public string szMod3;
        public string szMod4;
        public string szSocialSecurity;
        public string szDiagnosis1;
        public string szDiagnosis2;
        public string szDiagnosis3;
        public string szDiagnosis4;
        public string szDiagnosis5;
        public string szDiagnosis6;
        public string szDiagnosis7;
        public string szDiagnosis8;
        public string szDiagnosis9;
        public string szDiagnosis10;
        public string szDiagnosis11;
        public string szDiagnosis12;
        public DateTime DateFrom;
        public DateTime BirthDate;
        public int Units;
        public int Order;

        public CHL7PostData()
        {
        }
    }
}
