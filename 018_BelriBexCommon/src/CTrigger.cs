/*
 * Holds one trigger record as public fields, with the originating system kept behind the CreatedBy
 * property; only the constructor supplies starting values, so anything it skips keeps its type
 * default.
 */
using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    [ComVisible(false)]
    public class CTrigger
    {
        public string ID;
        public int IntID;
        public DateTime? CreateDt;
        public DateTime LastProcessedDt;
        public string CharID;
        public int CaseID;
        public string ErrorMsg;
        public eTriggerTableType TableType;
        public eHL7MessageType HL7MsgType;
        public eHL7EventType EventType;
        public eTriggerStatus Status;
        public eMergeSequence MergeSequence;
        public string MergeReference;
        public string UserCode;
        public string ProviderCode;
        public string DiagnosisCode;
        public string ProcedureCode;
        public string FacilityCode;

        private eTargetSystem mCreatedBy;

        public eTargetSystem CreatedBy
        {
            get { return mCreatedBy; }
            set { mCreatedBy = value; }
        }

        public CTrigger()
        {
            // CreateDt takes local machine time at construction. Of the string fields, only ID and
            // CharID are set to empty here; the rest stay null until assigned.
            CreateDt = DateTime.Now;
            LastProcessedDt = DateTime.MinValue;
            ID = "";
            CharID = "";
            CreatedBy = eTargetSystem.Undefined;
        }
    }
}
