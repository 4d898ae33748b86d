using System.Collections.Generic;

namespace CMANSI
{
    /// <summary>
    /// The X12 reports the program reads, keyed by the file type of a received report (its
    /// transaction set ID), with their names.
    /// </summary>
    public class AnsiType : Dictionary<string, string>
    {
        public static AnsiType GetList()
        {
            return new AnsiType
            {
                { "835", "Claim Payment/Advice" },
                { "277", "Claim Status Response" },
                { "271", "Eligibility Response" },
                { "999", "Implementation Acknowledgment" },
                { "997", "Functional Acknowledgment" },
            };
        }
    }

    /// <summary>
    /// The machine-readable reports the program reads, keyed by file type, with their names: a
    /// clearinghouse's response to a claim file (the accepted and rejected claims by payer).
    /// </summary>
    public class MachineReportType : Dictionary<string, string>
    {
        public static MachineReportType GetList()
        {
            return new MachineReportType
            {
                { "MRR", "Claim File Response" },
            };
        }
    }
}
