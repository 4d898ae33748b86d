// Stand-in for CommStudio.ISaxComm, the default interface of the CommStudio SaxComm ActiveX control:
// the properties and methods the AxSaxComm wrapper (001_AxCommStudio) calls, with the types it passes.
namespace CommStudio
{
	public interface ISaxComm
	{
		stdole.IFontDisp Font { get; set; }
		bool Enabled { get; set; }
		string Settings { get; set; }
		TerminalColor BackColor { get; set; }
		bool AbortTransfer { get; set; }
		int AutoProcess { get; set; }
		bool AutoReceive { get; set; }
		int AutoScroll { get; set; }
		bool AutoScrollColumn { get; set; }
		bool AutoScrollKeyboard { get; set; }
		bool AutoScrollRow { get; set; }
		bool AutoSend { get; set; }
		AutoSize AutoSize { get; set; }
		BackSpace BackSpace { get; set; }
		bool Break { get; set; }
		bool Busy { get; }
		string CaptureFilename { get; set; }
		CaptureMode CaptureMode { get; set; }
		bool CDHolding { get; }
		int CDTimeOut { get; set; }
		ColorFilter ColorFilter { get; set; }
		int Columns { get; set; }
		object ComInput { get; }
		string ComLineInput { get; }
		bool CommEcho { get; set; }
		CommError CommError { get; }
		CommEvent CommEvent { get; }
		int CommHandle { get; set; }
		object CommPort { get; set; }
		bool CommSpy { get; set; }
		bool CommSpyEvents { get; set; }
		bool CommSpyInput { get; set; }
		bool CommSpyOutput { get; set; }
		bool CommSpyProperties { get; set; }
		bool CommSpyWarnings { get; set; }
		string Contents { get; set; }
		bool CTSHolding { get; }
		int CTSTimeOut { get; set; }
		int CursorColumn { get; set; }
		int CursorRow { get; set; }
		string PortStatus { get; }
		DialMode DialMode { get; set; }
		int DialTimeOut { get; set; }
		string Display { set; }
		string DisplayLine { set; }
		string Download { set; }
		bool DSRHolding { get; }
		int DSRTimeOut { get; set; }
		bool DTRHolding { get; set; }
		bool Echo { get; set; }
		Emulation Emulation { get; set; }
		EndOfLineMode EndOfLineMode { get; set; }
		int FillModemCombo { set; }
		int FillModemList { set; }
		TerminalColor ForeColor { get; set; }
		Handshaking Handshaking { get; set; }
		bool HangUp { get; }
		bool IgnoreOnComm { get; set; }
		int InBufferCount { get; set; }
		int InBufferSize { get; set; }
		bool InitModem { get; }
		bool InitModemForAnswer { get; }
		bool InputEcho { get; set; }
		int InputLen { get; set; }
		int Interval { get; set; }
		int InTimeOut { get; set; }
		int LookUp { get; }
		string LookUpInput { get; }
		int LookUpInputLen { get; set; }
		string LookUpSeparator { get; set; }
		string LookUpText { get; set; }
		int LookUpTimeOut { get; set; }
		string ModemAnswerCommand { get; set; }
		string ModemDialPulseCommand { get; set; }
		string ModemDialToneCommand { get; set; }
		string ModemHangUpCommand { get; set; }
		int ModemIndex { get; set; }
		string ModemInitCommand { get; set; }
		string ModemTitle { get; set; }
		int Notification { get; set; }
		bool NullDiscard { get; set; }
		int OutBufferCount { get; set; }
		int OutBufferSize { get; set; }
		object Output { set; }
		string OutputLine { set; }
		string OutputModem { set; }
		string ParityReplace { get; set; }
		int Pause { set; }
		bool PortOpen { get; set; }
		int Rows { get; set; }
		int RThreshold { get; set; }
		bool RTSEnable { get; set; }
		string ScrollContents { get; }
		int ScrollRows { get; set; }
		int SelLength { get; set; }
		int SelStart { get; set; }
		string SelText { get; }
		bool ShutDown { get; set; }
		int SThreshold { get; set; }
		string Upload { set; }
		string XferDestFilename { get; set; }
		int XferFileSize { get; }
		string XferMessage { get; }
		XferProtocol XferProtocol { get; set; }
		string XferSourceFilename { get; }
		XferStatus XferStatus { get; }
		StatusDialog XferStatusDialog { get; set; }
		int XferTransferred { get; }
		object Input { get; }
		string LineInput { get; }
		int CommID { get; set; }
		int OutTimeOut { get; set; }
		bool ToolbarVisible { get; set; }
		bool StatusbarVisible { get; set; }
		string PhoneNumber { get; set; }
		string ProjectFilename { get; set; }
		StatusDialog DialStatusDialog { get; set; }
		bool UseTAPI { get; set; }
		CommBorderStyle BorderStyle { get; set; }
		string XferPath { get; set; }
		string SerialNumber { get; set; }
		TapiLocation Locations { get; }
		bool AnswerCalls { get; set; }
		ScriptExtension ScriptExtension { get; }
		CommInputMode InputMode { get; set; }
		CommPort CommPorts { get; }
		string Location { get; set; }
		string Config { get; set; }
		bool DTREnable { get; set; }
		bool CommSpyTransfer { get; set; }
		bool AutoZModem { get; set; }
		ResumeMethod ResumeMethod { get; set; }
		bool PropertiesDialog();
		PortType GetPortType(string portName);
		void ShowSysInfo();
		string TranslatePhoneNumber(string number);
		string ContentsAt(short col, short row, short len);
		short HostInputKey();
		string HostInput(short maximumLength);
		string HostInputPassword(short maximumLength);
		void HostPrint(string text);
		void HostLocate(short row, short col);
		void HostColor(TerminalColor foreground, TerminalColor background);
		void HostCLS();
		bool WaitUntilEndOfTransfer();
		void put_AllowSending(bool newVal);
		void DoCommand(CommCommand command);
		CommandState get_CommandState(CommCommand command);
		void set_CommandState(CommCommand command, CommandState pVal);
		void About();
	}
}
