// Stand-in for the enums of the CommStudio SaxComm ActiveX control's type library that the AxSaxComm
// wrapper (001_AxCommStudio) passes through. Their members are not known here; the one the stand-in
// SaxComm sets itself (CommEvent on received data) is numbered as the MSComm OnComm constant.
namespace CommStudio
{
	public enum AutoSize { }
	public enum BackSpace { }
	public enum CaptureMode { }
	public enum ColorFilter { }
	public enum CommBorderStyle { }
	public enum CommCommand { }
	public enum CommError { }
	public enum CommEvent { comEvReceive = 2 }
	public enum CommInputMode { }
	public enum CommPort { }
	public enum CommandState { }
	public enum DialMode { }
	public enum Emulation { }
	public enum EndOfLineMode { }
	public enum Handshaking { }
	public enum PortType { }
	public enum ResumeMethod { }
	public enum ScriptExtension { }
	public enum StatusDialog { }
	public enum TapiLocation { }
	public enum TerminalColor { }
	public enum XferProtocol { }
	public enum XferStatus { }
}
