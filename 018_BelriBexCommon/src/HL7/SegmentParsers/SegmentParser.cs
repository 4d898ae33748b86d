/*
 * Splits one HL7 segment line on '|' and builds a typed segment object chosen by its first field.
 * The field array and a CSegmentDelimiters set, which carries HL7's usual component, repetition,
 * escape and subcomponent characters, are passed to that type's constructor. Unrecognized types, a
 * lone end-of-block character and any failure during splitting all yield a CUnknownSegment. The
 * static EMR value is shared process-wide and forwarded only to the MSH segment.
 */
using BelriBex.Common.HL7;
using BelriBex.Common.Utilities;
using BelriBex.Common.Logging;

namespace BelriBex.Common.HL7.SegmentParsers
{
	/// <summary>
	/// Summary description for CSegmentDelimiters.
	/// </summary>
	public class CSegmentDelimiters
	{
		public char ComponentDelimiter='^';
		public char RepetitionDelimiter='~';
		public char EscapeDelimiter='\\';
		public char SubcomponentDelimiter='&';

		public CSegmentDelimiters() {}
	}

	public class CUnknownSegment : CHL7Segment
	{
		public CUnknownSegment()
		{
			this.SegmentType = eSegmentType.UNKNOWN;
		}
	}

	/// <summary>
	/// Summary description for CSegmentParser.
	/// </summary>
	public class CSegmentParser
	{
        private const char FIELDSEP = '|';

        private static eTargetSystem _EMR;
        public static eTargetSystem EMR
        {
            get { return _EMR; }
            set { _EMR = value; }
        }

		public static CHL7Segment Parse(string sSegment, CSegmentDelimiters Delimiters)
		{
			string sSegmentCopy="";
			string[] sFields=null;
			int iFieldCount=0;
			char[] FieldSeparator =  {FIELDSEP};
			CHL7Segment segment=null;
			string sSegmentType="";

			try
			{
				sSegmentCopy=sSegment;
				sFields=sSegmentCopy.Split(FieldSeparator);							
				iFieldCount=sFields.Length;

                if (ApplicationSettings.appSettings().LogEvents)
                {
                    BelriBexLogging.WriteEventLogFile("Segment parsing:     " + sSegmentCopy);

                    for (int i = 0; i < sFields.Length; i++)
                    {
                        BelriBexLogging.WriteEventLogFile("Segment fields:      " + sFields[i]);
                    }

                    BelriBexLogging.WriteEventLogFile("Segment field count: " + iFieldCount);
                }

				// A line holding only character 28 splits into one field. It comes back marked as
				// parsed successfully, so the end marker is not treated as an error. An empty line
				// throws on TestChar[0] and falls to the catch below.
				if (iFieldCount==1)
				{
					//Is the only character coming in the 28 (a lone end-of-block character)
					char[] TestChar=sFields[0].ToCharArray();
					if (TestChar[0]==(char)28)
					{
						CUnknownSegment dummySegment = new CUnknownSegment();
						dummySegment.ParsedSuccessfully = true;
						return dummySegment;
					}
				}
                // This exception is caught just below, so an incomplete segment returns as a
                // CUnknownSegment without ParsedSuccessfully being set to true here.
                if (iFieldCount < 2)
                {
                    throw new HL7Exception("Error: Segment received with < 2 fields. An incomplete message segment was received from the external system: " + sSegment);
                }

				sSegmentType=sFields[0];

                // Removes newlines at either end of the segment ID, so "\nPID" becomes "PID".
                // Spaces and carriage returns are removed by the Trim in the switch.
                if (sSegmentType.Contains("\n"))
                {
                    sSegmentType = sSegmentType.Trim('\n');
                }

			}
			catch (System.Exception)
			{
				// Any failure above, including a null sSegment, ends up here instead of reaching
				// the caller.
				return new CUnknownSegment();
			}

			// Matching is case-sensitive, so "msh" falls to the default case.
			switch(sSegmentType.Trim())
			{
				case "MSH":
					// Only the MSH segment receives the EMR target, which must be set before the
					// header is parsed.
					segment = new CMessageSegment(sFields, Delimiters, _EMR);
					break;
				case "MSA":
					segment = new CMessageAcknowledgeSegment(sFields, Delimiters);
					break;
				case "EVN":
					segment = new CEventSegment(sFields, Delimiters);
					break;
				case "PID":
					segment = new CPatientIDSegment(sFields, Delimiters);
					break;
				case "PV1":
					segment = new CPatientVisitSegment(sFields, Delimiters);
					break;
				case "ORC":
					segment = new CCommonOrderSegment(sFields,Delimiters);
					break;
				case "DG1":
					segment = new CDiagnosisSegment(sFields, Delimiters);
					break;
				case "FT1":
					segment = new CFinancialTransactionSegment(sFields, Delimiters);
					break;
            		case "SCH":
				   	segment=new ScheduleSegment(sFields, Delimiters);
				   	break;
				default:
					segment=new CUnknownSegment();
					break;
			}

			return segment;
		}
	}
}
