namespace BelriBex.Common.HL7.SegmentParsers
{
    /// <summary>
    /// This class parses an HL7 MSH segment into its elements.
    /// </summary>
    /// <created>July 6, 2011</created>
    public class CMessageSegment : CHL7Segment
	{
		//Let's default these values in case we don't get anything on an ACK
		public eHL7MessageType MessageType;					//MSH-9-1: Directly
		public eHL7EventType EventType;						//MSH-9-2: Directly
		/// <summary>
		/// These defaults remain in effect whenever the encoding characters are missing or shorter
		/// than four, as can happen on an ACK.
		/// </summary>
		public char ComponentDelimiter = '^';				//MSH-2-1: Directly
		public char RepetitionDelimiter = '~';				//MSH-2-2: Directly
		public char EscapeDelimiter = '\\';					//MSH-2-3: Directly
		public char SubcomponentDelimiter = '&';			//MSH-2-4: Directly
		public string ControlID = "";							//MSH-10: Directly
		public string MessageTime = "";						//MSH-7: Directly
		public string Security = "";							//MSH-8: Directly
		public string SendingApplication = "";				//MSH-3:	Directly

		/// <summary>
		/// Each value equals its index in Fields. Index 1 holds the four encoding characters, in
		/// the order component, repetition, escape, subcomponent.
		/// </summary>
		enum eFieldPositions : int
		{
			Header = 0,
			EncodingDelimiters,
			SendingApplication,
			SendingFacility,
			ReceivingApplication,
			ReceivingFacility,
			MessageTime,
			Security,
			MessageType,
			ControlID,
			ProcessingID,
			VersionID,
			Sequence,
			ContPointer,
			AccptAckType,
			AppAckType,
			CountryCode,
			CharacterSet,
			PrincLang,
			AltCharSchm
		}

        /// <summary>
        /// This constructor parses the HL7 MSH segment passed as an array of Strings into its component components.
        /// </summary>
        /// <param name="Delimiters">The set of Delimiters for this segment.</param>
        /// <param name="Fields">The MSH segment passed in as an array of Strings for each of its constituent Fields.</param>
        /// <created>July 6, 2011</created>
        public CMessageSegment(string[] Fields, CSegmentDelimiters Delimiters, eTargetSystem EMR)
		{
			SegmentType = eSegmentType.MSH;

			// ControlID is index 9, so fewer than ten fields cannot carry a control ID.
			if(Fields.Length < 10)
			{
				ParseError = "Insufficient fields in MSH segment";
				return;
			}
			else
			{
				string field = Fields[(int)eFieldPositions.EncodingDelimiters];
				// Returns with neither ParseError nor ParsedSuccessfully set, and the default
				// delimiters are kept.
				if(field.Length < 4) return;
				ComponentDelimiter = field[0];
				RepetitionDelimiter = field[1];
				EscapeDelimiter = field[2];
				SubcomponentDelimiter = field[3];

				field = Fields[(int)eFieldPositions.MessageType];
				// The first three characters are the message type, so a shorter field cannot be
				// classified.
				if(field.Length < 3)
				{
					ParseError = "Invalid MSG-EVT field in MSG segment";
					return;
				}
				// Pick apart message type and event type
				switch(field.Substring(0,3))
				{
					case "DFT":
                        MessageType = eHL7MessageType.DFT;
						break;
					case "ACK":
                        MessageType = eHL7MessageType.ACK;
						break;
					case "SIU":
						MessageType = eHL7MessageType.SIU;
						break;
					default:
						ParseError = "Invalid Message type in MSG segment";
						return;
				}
				// The event type occupies characters 4 to 6, as in "DFT^P03" giving "P03". The
				// character at index 3 is skipped without being checked.
				if(field.Length >= 7)
				{
					switch (field.Substring(4,3))
					{
						case "P03":
                            EventType = eHL7EventType.P03;
							break;
						case "S14":
                            EventType = eHL7EventType.S14;
							break;
						case "S15":
							EventType = eHL7EventType.S15;
							break;
						default:
                            // An unrecognised or missing event type does not fail the parse. It is
                            // recorded as UNKNOWN.
                            EventType = eHL7EventType.UNKNOWN;
							break;
					}
				}
				else
				{
                    EventType = eHL7EventType.UNKNOWN;
				}

				ControlID = Fields[(int)eFieldPositions.ControlID];
				MessageTime = Fields[(int)eFieldPositions.MessageTime];
				Security = Fields[(int)eFieldPositions.Security];
				SendingApplication = Fields[(int)eFieldPositions.SendingApplication];
				ParsedSuccessfully = true;
			}	//End of else clause
		}		//End of constructor
	}
}
