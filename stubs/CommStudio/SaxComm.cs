// Stand-in for the CommStudio SaxComm ActiveX control (coclass ac7079fb-0ac8-4ea7-bc2f-f2778d23cef3),
// as a managed class behind ISaxComm. The port side does real work: CommPort, Settings and PortOpen
// open the serial port through System.IO.Ports.SerialPort, Output sends, and received data is kept
// for Input and raises Receive and OnComm on the sink. Modem, TAPI, terminal emulation and file
// transfer are not done: their properties are only held, and their methods raise NotSupportedException.
// Errors of the port come as the control's errors do through COM interop: a COMException with the
// control's error number (FACILITY_CONTROL).
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace CommStudio
{
	public class SaxComm : ISaxComm
	{
		// Control errors, numbered as MSComm's: 8002 invalid port number, 8018 port not open.
		private const int PortInvalid = unchecked((int)0x800A1F42);
		private const int PortNotOpen = unchecked((int)0x800A1F52);

		// The port's bytes are passed as text one character per byte, as the control's strings carry them.
		private static readonly Encoding Bytes = Encoding.GetEncoding(28591);

		private readonly _ISaxCommEvents _events;
		private readonly SynchronizationContext _context;
		private readonly StringBuilder _input = new StringBuilder();
		private readonly Dictionary<CommCommand, CommandState> _commandStates = new Dictionary<CommCommand, CommandState>();
		private IDisposable _device;
		private Stream _stream;
		private bool _allowSending;

		/// <summary>
		/// The control, advised to the sink that receives its events. Events are raised on the
		/// thread that created the control (through its synchronization context), as an
		/// ActiveX control raises them on its own thread.
		/// </summary>
		public SaxComm(_ISaxCommEvents events)
		{
			_events = events;
			_context = SynchronizationContext.Current;
		}

		public bool Enabled { get; set; } = true;

		/// <summary>"baud,parity,data bits,stop bits", e.g. "9600,n,8,1"; taken when the port opens.</summary>
		public string Settings { get; set; } = "9600,n,8,1";

		/// <summary>The port: its device name (e.g. "/dev/ttyUSB0"), or a number n for COMn.</summary>
		public object CommPort { get; set; } = 1;

		public bool PortOpen
		{
			get { return _stream != null; }
			set
			{
				if (value == PortOpen)
					return;
				if (value)
					Open();
				else
					Close();
			}
		}

		/// <summary>Sends a string (one byte per character) or a byte array.</summary>
		public object Output
		{
			set
			{
				Stream stream = _stream;
				if (stream == null)
					throw new COMException("Operation valid only when the port is open", PortNotOpen);
				byte[] bytes = value as byte[] ?? Bytes.GetBytes(Convert.ToString(value));
				stream.Write(bytes, 0, bytes.Length);
				stream.Flush();
			}
		}

		/// <summary>Takes the received characters, at most InputLen of them (0: all).</summary>
		public object Input
		{
			get
			{
				lock (_input)
				{
					int count = InputLen > 0 ? Math.Min(InputLen, _input.Length) : _input.Length;
					string text = _input.ToString(0, count);
					_input.Remove(0, count);
					return text;
				}
			}
		}

		public int InputLen { get; set; }

		/// <summary>The number of received characters not yet taken; setting 0 empties the buffer.</summary>
		public int InBufferCount
		{
			get { lock (_input) return _input.Length; }
			set
			{
				if (value == 0)
					lock (_input) _input.Clear();
			}
		}

		public CommEvent CommEvent { get; private set; }

		private void Open()
		{
			string name = CommPort as string ?? "COM" + Convert.ToInt32(CommPort);
			string[] settings = Settings.Split(',');
			var port = new SerialPort(name, int.Parse(settings[0]), ToParity(settings[1]), int.Parse(settings[2]), ToStopBits(settings[3]));
			try
			{
				port.Open();
				_device = port;
				_stream = port.BaseStream;
			}
			catch (IOException)
			{
				// Mono 6.8's SerialPort refuses a device without modem lines, such as a pseudo-terminal
				// (its DTR ioctl fails after it has set the line settings: mono/mono#21203, fixed in
				// Mono 6.12). Such a device is used as a plain stream, with the settings SerialPort set.
				try
				{
					var file = new FileStream(name, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
					_device = file;
					_stream = file;
				}
				catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
				{
					throw new COMException("Invalid port number: " + name + " (" + e.Message + ")", PortInvalid);
				}
			}
			catch (UnauthorizedAccessException e)
			{
				throw new COMException("Invalid port number: " + name + " (" + e.Message + ")", PortInvalid);
			}
			new Thread(Receive) { IsBackground = true, Name = "SaxComm " + name }.Start(_stream);
		}

		private void Close()
		{
			IDisposable device = _device;
			_stream = null;
			_device = null;
			device.Dispose();
		}

		/// <summary>Reads the port until it closes, keeping what comes for Input and raising Receive and OnComm.</summary>
		private void Receive(object state)
		{
			var stream = (Stream)state;
			var buffer = new byte[4096];
			try
			{
				int count;
				while ((count = stream.Read(buffer, 0, buffer.Length)) > 0 && stream == _stream)
				{
					lock (_input)
						_input.Append(Bytes.GetString(buffer, 0, count));
					Raise(() =>
					{
						CommEvent = CommEvent.comEvReceive;
						_events.OnReceive();
						_events.OnOnComm();
					});
				}
			}
			catch (Exception)
			{
				// The port was closed, or the device went away: reading ends.
			}
		}

		private void Raise(Action raise)
		{
			if (_context != null)
				_context.Post(_ => raise(), null);
			else
				raise();
		}

		private static Parity ToParity(string parity)
		{
			switch (parity.Trim().ToLowerInvariant())
			{
				case "e": return Parity.Even;
				case "o": return Parity.Odd;
				case "m": return Parity.Mark;
				case "s": return Parity.Space;
				default: return Parity.None;
			}
		}

		private static StopBits ToStopBits(string stopBits)
		{
			switch (stopBits.Trim())
			{
				case "1.5": return StopBits.OnePointFive;
				case "2": return StopBits.Two;
				default: return StopBits.One;
			}
		}

		// The commands' states are held; the put_AllowSending flag too.
		public CommandState get_CommandState(CommCommand command)
		{
			CommandState state;
			_commandStates.TryGetValue(command, out state);
			return state;
		}

		public void set_CommandState(CommCommand command, CommandState pVal) { _commandStates[command] = pVal; }

		public void put_AllowSending(bool newVal) { _allowSending = newVal; }

		// Dialogs, modem/TAPI, terminal emulation and file transfer: not in the stand-in.
		public bool PropertiesDialog() { throw NotHere("PropertiesDialog"); }
		public PortType GetPortType(string portName) { throw NotHere("GetPortType"); }
		public void ShowSysInfo() { throw NotHere("ShowSysInfo"); }
		public string TranslatePhoneNumber(string number) { throw NotHere("TranslatePhoneNumber"); }
		public string ContentsAt(short col, short row, short len) { throw NotHere("ContentsAt"); }
		public short HostInputKey() { throw NotHere("HostInputKey"); }
		public string HostInput(short maximumLength) { throw NotHere("HostInput"); }
		public string HostInputPassword(short maximumLength) { throw NotHere("HostInputPassword"); }
		public void HostPrint(string text) { throw NotHere("HostPrint"); }
		public void HostLocate(short row, short col) { throw NotHere("HostLocate"); }
		public void HostColor(TerminalColor foreground, TerminalColor background) { throw NotHere("HostColor"); }
		public void HostCLS() { throw NotHere("HostCLS"); }
		public bool WaitUntilEndOfTransfer() { throw NotHere("WaitUntilEndOfTransfer"); }
		public void DoCommand(CommCommand command) { throw NotHere("DoCommand"); }
		public void About() { throw NotHere("About"); }

		private static NotSupportedException NotHere(string member)
		{
			return new NotSupportedException("SaxComm." + member + " is not in the stand-in of the control");
		}

		// The rest of the control's properties are held as set.
		public stdole.IFontDisp Font { get; set; }
		public TerminalColor BackColor { get; set; }
		public bool AbortTransfer { get; set; }
		public int AutoProcess { get; set; }
		public bool AutoReceive { get; set; }
		public int AutoScroll { get; set; }
		public bool AutoScrollColumn { get; set; }
		public bool AutoScrollKeyboard { get; set; }
		public bool AutoScrollRow { get; set; }
		public bool AutoSend { get; set; }
		public AutoSize AutoSize { get; set; }
		public BackSpace BackSpace { get; set; }
		public bool Break { get; set; }
		public bool Busy { get; }
		public string CaptureFilename { get; set; }
		public CaptureMode CaptureMode { get; set; }
		public bool CDHolding { get; }
		public int CDTimeOut { get; set; }
		public ColorFilter ColorFilter { get; set; }
		public int Columns { get; set; }
		public object ComInput { get; }
		public string ComLineInput { get; }
		public bool CommEcho { get; set; }
		public CommError CommError { get; }
		public int CommHandle { get; set; }
		public bool CommSpy { get; set; }
		public bool CommSpyEvents { get; set; }
		public bool CommSpyInput { get; set; }
		public bool CommSpyOutput { get; set; }
		public bool CommSpyProperties { get; set; }
		public bool CommSpyWarnings { get; set; }
		public string Contents { get; set; }
		public bool CTSHolding { get; }
		public int CTSTimeOut { get; set; }
		public int CursorColumn { get; set; }
		public int CursorRow { get; set; }
		public string PortStatus { get; }
		public DialMode DialMode { get; set; }
		public int DialTimeOut { get; set; }
		public string Display { private get; set; }
		public string DisplayLine { private get; set; }
		public string Download { private get; set; }
		public bool DSRHolding { get; }
		public int DSRTimeOut { get; set; }
		public bool DTRHolding { get; set; }
		public bool Echo { get; set; }
		public Emulation Emulation { get; set; }
		public EndOfLineMode EndOfLineMode { get; set; }
		public int FillModemCombo { private get; set; }
		public int FillModemList { private get; set; }
		public TerminalColor ForeColor { get; set; }
		public Handshaking Handshaking { get; set; }
		public bool HangUp { get; }
		public bool IgnoreOnComm { get; set; }
		public int InBufferSize { get; set; }
		public bool InitModem { get; }
		public bool InitModemForAnswer { get; }
		public bool InputEcho { get; set; }
		public int Interval { get; set; }
		public int InTimeOut { get; set; }
		public int LookUp { get; }
		public string LookUpInput { get; }
		public int LookUpInputLen { get; set; }
		public string LookUpSeparator { get; set; }
		public string LookUpText { get; set; }
		public int LookUpTimeOut { get; set; }
		public string ModemAnswerCommand { get; set; }
		public string ModemDialPulseCommand { get; set; }
		public string ModemDialToneCommand { get; set; }
		public string ModemHangUpCommand { get; set; }
		public int ModemIndex { get; set; }
		public string ModemInitCommand { get; set; }
		public string ModemTitle { get; set; }
		public int Notification { get; set; }
		public bool NullDiscard { get; set; }
		public int OutBufferCount { get; set; }
		public int OutBufferSize { get; set; }
		public string OutputLine { private get; set; }
		public string OutputModem { private get; set; }
		public string ParityReplace { get; set; }
		public int Pause { private get; set; }
		public int Rows { get; set; }
		public int RThreshold { get; set; }
		public bool RTSEnable { get; set; }
		public string ScrollContents { get; }
		public int ScrollRows { get; set; }
		public int SelLength { get; set; }
		public int SelStart { get; set; }
		public string SelText { get; }
		public bool ShutDown { get; set; }
		public int SThreshold { get; set; }
		public string Upload { private get; set; }
		public string XferDestFilename { get; set; }
		public int XferFileSize { get; }
		public string XferMessage { get; }
		public XferProtocol XferProtocol { get; set; }
		public string XferSourceFilename { get; }
		public XferStatus XferStatus { get; }
		public StatusDialog XferStatusDialog { get; set; }
		public int XferTransferred { get; }
		public string LineInput { get; }
		public int CommID { get; set; }
		public int OutTimeOut { get; set; }
		public bool ToolbarVisible { get; set; }
		public bool StatusbarVisible { get; set; }
		public string PhoneNumber { get; set; }
		public string ProjectFilename { get; set; }
		public StatusDialog DialStatusDialog { get; set; }
		public bool UseTAPI { get; set; }
		public CommBorderStyle BorderStyle { get; set; }
		public string XferPath { get; set; }
		public string SerialNumber { get; set; }
		public TapiLocation Locations { get; }
		public bool AnswerCalls { get; set; }
		public ScriptExtension ScriptExtension { get; }
		public CommInputMode InputMode { get; set; }
		public CommPort CommPorts { get; }
		public string Location { get; set; }
		public string Config { get; set; }
		public bool DTREnable { get; set; }
		public bool CommSpyTransfer { get; set; }
		public bool AutoZModem { get; set; }
		public ResumeMethod ResumeMethod { get; set; }
	}
}
