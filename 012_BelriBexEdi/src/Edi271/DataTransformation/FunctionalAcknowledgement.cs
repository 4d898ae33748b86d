using System.Collections.Generic;

namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// A functional acknowledgement (997, or 999) of the 270 sent: the group header (AK1), one
	/// transaction per AK2..AK5 and the group trailer (AK9). The trailer is empty until an AK9
	/// fills it.
	/// </summary>
	public class FunctionalAcknowledgement
	{
		private FunctionalAcknowledgementGroupHeader _groupHeader = new FunctionalAcknowledgementGroupHeader();
		private FunctionalAcknowledgementGroupTrailer _groupTrailer = new FunctionalAcknowledgementGroupTrailer();
		private List<FunctionalAcknowledgementTransaction> _transactions = new List<FunctionalAcknowledgementTransaction>();

		public FunctionalAcknowledgementGroupHeader GroupHeader
		{
			get { return _groupHeader; }
			set { _groupHeader = value; }
		}

		public FunctionalAcknowledgementGroupTrailer GroupTrailer
		{
			get { return _groupTrailer; }
			set { _groupTrailer = value; }
		}

		public List<FunctionalAcknowledgementTransaction> Transactions
		{
			get { return _transactions; }
		}
	}

	/// <summary>
	/// One acknowledged transaction set: its header (AK2), the notes on its segments (AK3 with
	/// its AK4s) and its trailer (AK5).
	/// </summary>
	public class FunctionalAcknowledgementTransaction
	{
		private FunctionalAcknowledgementTransactionHeader _header = new FunctionalAcknowledgementTransactionHeader();
		private List<FunctionalAcknowledgementTransactionNotes> _notes = new List<FunctionalAcknowledgementTransactionNotes>();
		private FunctionalAcknowledgementTransactionTrailer _trailer = new FunctionalAcknowledgementTransactionTrailer();

		public FunctionalAcknowledgementTransactionHeader Header
		{
			get { return _header; }
			set { _header = value; }
		}

		public List<FunctionalAcknowledgementTransactionNotes> Notes
		{
			get { return _notes; }
		}

		public FunctionalAcknowledgementTransactionTrailer Trailer
		{
			get { return _trailer; }
			set { _trailer = value; }
		}
	}

	/// <summary>
	/// The note on one segment in error (AK3) and the notes on its elements (AK4).
	/// </summary>
	public class FunctionalAcknowledgementTransactionNotes
	{
		private FunctionalAcknowledgementSegmentNote _segmentNote = new FunctionalAcknowledgementSegmentNote();
		private List<FunctionalAcknowledgementElementNote> _elementNotes = new List<FunctionalAcknowledgementElementNote>();

		public FunctionalAcknowledgementSegmentNote SegmentNote
		{
			get { return _segmentNote; }
			set { _segmentNote = value; }
		}

		public List<FunctionalAcknowledgementElementNote> ElementNotes
		{
			get { return _elementNotes; }
		}
	}

	/// <summary>
	/// AK1: the functional identifier code and group control number acknowledged.
	/// </summary>
	public class FunctionalAcknowledgementGroupHeader
	{
		private string _idCode = string.Empty;
		private string _controlNumber = string.Empty;

		public string IdCode
		{
			get { return _idCode; }
			set { _idCode = value; }
		}

		public string ControlNumber
		{
			get { return _controlNumber; }
			set { _controlNumber = value; }
		}
	}

	/// <summary>
	/// AK2: the transaction set identifier code and control number acknowledged.
	/// </summary>
	public class FunctionalAcknowledgementTransactionHeader
	{
		private string _idCode = string.Empty;
		private string _controlNumber = string.Empty;

		public string IdCode
		{
			get { return _idCode; }
			set { _idCode = value; }
		}

		public string ControlNumber
		{
			get { return _controlNumber; }
			set { _controlNumber = value; }
		}
	}

	/// <summary>
	/// AK3: the segment ID in error, its position in the transaction set, its loop and the
	/// segment syntax error code.
	/// </summary>
	public class FunctionalAcknowledgementSegmentNote
	{
		private string _idCode = string.Empty;
		private string _segmentPosition = string.Empty;
		private string _loopIdCode = string.Empty;
		private string _syntaxErrorCode = string.Empty;

		public string IdCode
		{
			get { return _idCode; }
			set { _idCode = value; }
		}

		public string SegmentPosition
		{
			get { return _segmentPosition; }
			set { _segmentPosition = value; }
		}

		public string LoopIdCode
		{
			get { return _loopIdCode; }
			set { _loopIdCode = value; }
		}

		public string SyntaxErrorCode
		{
			get { return _syntaxErrorCode; }
			set { _syntaxErrorCode = value; }
		}
	}

	/// <summary>
	/// AK4: the element's position in the segment, its data element reference number, the
	/// element syntax error code and a copy of the bad element.
	/// </summary>
	public class FunctionalAcknowledgementElementNote
	{
		private string _segmentPosition = string.Empty;
		private string _referenceNumber = string.Empty;
		private string _errorCode = string.Empty;
		private string _badDataElement = string.Empty;

		public string SegmentPosition
		{
			get { return _segmentPosition; }
			set { _segmentPosition = value; }
		}

		public string ReferenceNumber
		{
			get { return _referenceNumber; }
			set { _referenceNumber = value; }
		}

		public string ErrorCode
		{
			get { return _errorCode; }
			set { _errorCode = value; }
		}

		public string BadDataElement
		{
			get { return _badDataElement; }
			set { _badDataElement = value; }
		}
	}

	/// <summary>
	/// AK5: the transaction set acknowledgement code (A, E, M, R, W or X) and up to five syntax
	/// error codes.
	/// </summary>
	public class FunctionalAcknowledgementTransactionTrailer
	{
		private string _acknowledgementCode = string.Empty;
		private string _syntaxErrorCode1 = string.Empty;
		private string _syntaxErrorCode2 = string.Empty;
		private string _syntaxErrorCode3 = string.Empty;
		private string _syntaxErrorCode4 = string.Empty;
		private string _syntaxErrorCode5 = string.Empty;

		public string AcknowledgementCode
		{
			get { return _acknowledgementCode; }
			set { _acknowledgementCode = value; }
		}

		public string SyntaxErrorCode1
		{
			get { return _syntaxErrorCode1; }
			set { _syntaxErrorCode1 = value; }
		}

		public string SyntaxErrorCode2
		{
			get { return _syntaxErrorCode2; }
			set { _syntaxErrorCode2 = value; }
		}

		public string SyntaxErrorCode3
		{
			get { return _syntaxErrorCode3; }
			set { _syntaxErrorCode3 = value; }
		}

		public string SyntaxErrorCode4
		{
			get { return _syntaxErrorCode4; }
			set { _syntaxErrorCode4 = value; }
		}

		public string SyntaxErrorCode5
		{
			get { return _syntaxErrorCode5; }
			set { _syntaxErrorCode5 = value; }
		}
	}

	/// <summary>
	/// AK9: the group acknowledgement code (A, E, M, P, R, W or X), the counts of transaction
	/// sets included, received and accepted, and up to five group syntax error codes.
	/// </summary>
	public class FunctionalAcknowledgementGroupTrailer
	{
		private string _groupAcknowledgementCode = string.Empty;
		private string _numberIncludedTransactionSets = string.Empty;
		private string _numberReceivedTransactionSets = string.Empty;
		private string _numberAcceptedTransactionSets = string.Empty;
		private string _errorCode1 = string.Empty;
		private string _errorCode2 = string.Empty;
		private string _errorCode3 = string.Empty;
		private string _errorCode4 = string.Empty;
		private string _errorCode5 = string.Empty;

		public string GroupAcknowledgementCode
		{
			get { return _groupAcknowledgementCode; }
			set { _groupAcknowledgementCode = value; }
		}

		public string NumberIncludedTransactionSets
		{
			get { return _numberIncludedTransactionSets; }
			set { _numberIncludedTransactionSets = value; }
		}

		public string NumberReceivedTransactionSets
		{
			get { return _numberReceivedTransactionSets; }
			set { _numberReceivedTransactionSets = value; }
		}

		public string NumberAcceptedTransactionSets
		{
			get { return _numberAcceptedTransactionSets; }
			set { _numberAcceptedTransactionSets = value; }
		}

		public string ErrorCode1
		{
			get { return _errorCode1; }
			set { _errorCode1 = value; }
		}

		public string ErrorCode2
		{
			get { return _errorCode2; }
			set { _errorCode2 = value; }
		}

		public string ErrorCode3
		{
			get { return _errorCode3; }
			set { _errorCode3 = value; }
		}

		public string ErrorCode4
		{
			get { return _errorCode4; }
			set { _errorCode4 = value; }
		}

		public string ErrorCode5
		{
			get { return _errorCode5; }
			set { _errorCode5 = value; }
		}
	}
}
