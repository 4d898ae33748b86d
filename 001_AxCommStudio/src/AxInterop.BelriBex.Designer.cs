namespace AxCommStudio {
    /// <summary>
    /// Support for control SaxComm
    ///</summary>
    [global::System.ComponentModel.DefaultEvent("Receive")]
    [global::System.Windows.Forms.AxHost.ClsidAttribute("{ac7079fb-0ac8-4ea7-bc2f-f2778d23cef3}")]
    [global::System.ComponentModel.DesignTimeVisible(true)]
    public class AxSaxComm : global::System.Windows.Forms.AxHost {
        private CommStudio.ISaxComm ocx;
        private AxSaxCommEventMulticaster eventMulticaster;
        private global::System.Windows.Forms.AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        ///Initializes a new instance of <see cref="AxSaxComm"/> and 
        ///opens it in a window or in a hosting container.
        /// </summary>
        public AxSaxComm() : 
                base("ac7079fb-0ac8-4ea7-bc2f-f2778d23cef3") {
        }

        /// <summary>
        /// Font
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.ComponentModel.Browsable(true)]
        [global::System.Runtime.InteropServices.DispIdAttribute(-512)]
        [global::System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")]
        public override global::System.Drawing.Font Font {
            get {
                if (((ocx != null) 
                            && this.PropsValid())) {
                    return global::System.Windows.Forms.AxHost.GetFontFromIFont(ocx.Font);
                }
                return base.Font;
            }
            set {
                base.Font = value;
                if ((ocx != null)) {
                    ocx.Font = ((stdole.IFontDisp)(global::System.Windows.Forms.AxHost.GetIFontFromFont(value)));
                }
            }
        }

        /// <summary>
        /// Enabled
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.ComponentModel.Browsable(true)]
        [global::System.Runtime.InteropServices.DispIdAttribute(-514)]
        public override bool Enabled {
            get {
                if (((ocx != null) 
                            && this.PropsValid())) {
                    return ocx.Enabled;
                }
                return base.Enabled;
            }
            set {
                base.Enabled = value;
                if ((ocx != null)) {
                    ocx.Enabled = value;
                }
            }
        }
        
        /// <summary>
        /// Settings
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x1)]
        public virtual string Settings {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Settings", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }         
                return ocx.Settings;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Settings", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Settings = value;
            }
        }
        
        /// <summary>
        /// BackColor
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x2)]
        public virtual CommStudio.TerminalColor CtlBackColor {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlBackColor", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.BackColor;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlBackColor", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.BackColor = value;
            }
        }
        
        /// <summary>
        /// AbortTransfer
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x3)]
        public virtual bool AbortTransfer {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AbortTransfer", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AbortTransfer;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AbortTransfer", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AbortTransfer = value;
            }
        }
        
        /// <summary>
        /// AutoProcess
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x5)]
        public virtual int AutoProcess {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoProcess", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoProcess;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoProcess", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoProcess = value;
            }
        }
        
        /// <summary>
        /// AutoReceive
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6)]
        public virtual bool AutoReceive {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoReceive", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoReceive;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoReceive", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoReceive = value;
            }
        }
        
        /// <summary>
        /// AutoScroll
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x7)]
        public virtual int AutoScroll {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScroll", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoScroll;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScroll", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoScroll = value;
            }
        }
        
        /// <summary>
        /// AutoScrollColumn
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x8)]
        public virtual bool AutoScrollColumn {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScrollColumn", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoScrollColumn;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScrollColumn", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoScrollColumn = value;
            }
        }
        
        /// <summary>
        /// AutoScrollKeyboard
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x9)]
        public virtual bool AutoScrollKeyboard {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScrollKeyboard", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoScrollKeyboard;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScrollKeyboard", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoScrollKeyboard = value;
            }
        }
        
        /// <summary>
        /// AutoScrollRow
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0xA)]
        public virtual bool AutoScrollRow {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScrollRow", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoScrollRow;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoScrollRow", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoScrollRow = value;
            }
        }
        
        /// <summary>
        /// AutoSend
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0xB)]
        public virtual bool AutoSend {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoSend", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoSend;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoSend", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoSend = value;
            }
        }
        
        /// <summary>
        /// AutoSize
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0xC)]
        public virtual CommStudio.AutoSize CtlAutoSize {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlAutoSize", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoSize;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlAutoSize", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoSize = value;
            }
        }
        
        /// <summary>
        /// BackSpace
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0xD)]
        public virtual CommStudio.BackSpace BackSpace {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("BackSpace", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.BackSpace;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("BackSpace", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.BackSpace = value;
            }
        }
        
        /// <summary>
        /// Break
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0xE)]
        public virtual bool Break {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Break", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Break;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Break", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Break = value;
            }
        }
        
        /// <summary>
        /// Busy
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0xF)]
        public virtual bool Busy {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Busy", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Busy;
            }
        }
        
        /// <summary>
        /// CaptureFilename
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x10)]
        public virtual string CaptureFilename {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CaptureFilename", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CaptureFilename;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CaptureFilename", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CaptureFilename = value;
            }
        }
        
        /// <summary>
        /// CaptureMode
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x11)]
        public virtual CommStudio.CaptureMode CaptureMode {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CaptureMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CaptureMode;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CaptureMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CaptureMode = value;
            }
        }
        
        /// <summary>
        /// CDHolding
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x12)]
        public virtual bool CDHolding {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CDHolding", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CDHolding;
            }
        }
        
        /// <summary>
        /// CDTimeOut
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x13)]
        public virtual int CDTimeOut {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CDTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CDTimeOut;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CDTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CDTimeOut = value;
            }
        }
        
        /// <summary>
        /// ColorFilter
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x14)]
        public virtual CommStudio.ColorFilter ColorFilter {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ColorFilter", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ColorFilter;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ColorFilter", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ColorFilter = value;
            }
        }
        
        /// <summary>
        /// Columns
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x15)]
        public virtual int Columns {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Columns", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Columns;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Columns", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Columns = value;
            }
        }
        
        /// <summary>
        /// ComInput
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x16)]
        public virtual object ComInput {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ComInput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }            
                return ocx.ComInput;
            }
        }

        /// <summary>
        /// ComLineInput
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x17)]
        public virtual string ComLineInput {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ComLineInput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }          
                return ocx.ComLineInput;
            }
        }
        
        /// <summary>
        /// CommEcho
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x18)]
        public virtual bool CommEcho {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommEcho", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommEcho;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommEcho", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommEcho = value;
            }
        }
        
        /// <summary>
        /// CommError
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x19)]
        public virtual CommStudio.CommError CommError {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommError", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommError;
            }
        }
        
        /// <summary>
        /// CommEvent
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x1A)]
        public virtual CommStudio.CommEvent CommEvent {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommEvent", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommEvent;
            }
        }
        
        /// <summary>
        /// CommHandle
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x1B)]
        public virtual int CommHandle {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommHandle", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommHandle;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommHandle", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommHandle = value;
            }
        }

        /// <summary>
        /// CommPort
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x1C)]
        public virtual object CommPort {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommPort", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommPort;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommPort", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommPort = value;
            }
        }
        
        /// <summary>
        /// CommSpy
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x1D)]
        public virtual bool CommSpy {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpy", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommSpy;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpy", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommSpy = value;
            }
        }
        
        /// <summary>
        /// CommSpyEvents
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x1E)]
        public virtual bool CommSpyEvents {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyEvents", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommSpyEvents;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyEvents", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommSpyEvents = value;
            }
        }
        
        /// <summary>
        /// CommSpyInput
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x1F)]
        public virtual bool CommSpyInput {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyInput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommSpyInput;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyInput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommSpyInput = value;
            }
        }
        
        /// <summary>
        /// CommSpyOutput
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x20)]
        public virtual bool CommSpyOutput {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyOutput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommSpyOutput;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyOutput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommSpyOutput = value;
            }
        }
        
        /// <summary>
        /// CommSpyProperties
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x21)]
        public virtual bool CommSpyProperties {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyProperties", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommSpyProperties;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyProperties", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommSpyProperties = value;
            }
        }
        
        /// <summary>
        /// CommSpyWarnings
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x22)]
        public virtual bool CommSpyWarnings {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyWarnings", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommSpyWarnings;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyWarnings", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommSpyWarnings = value;
            }
        }

        /// <summary>
        /// Contents
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x23)]
        public virtual string Contents {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Contents", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Contents;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Contents", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Contents = value;
            }
        }
        
        /// <summary>
        /// CTSHolding
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x24)]
        public virtual bool CTSHolding {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CTSHolding", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CTSHolding;
            }
        }
        
        /// <summary>
        /// CTSTimeOut
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x25)]
        public virtual int CTSTimeOut {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CTSTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CTSTimeOut;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CTSTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CTSTimeOut = value;
            }
        }
        
        /// <summary>
        /// CursorColumn
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x26)]
        public virtual int CursorColumn {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CursorColumn", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CursorColumn;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CursorColumn", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CursorColumn = value;
            }
        }
        
        /// <summary>
        /// CursorRow
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x27)]
        public virtual int CursorRow {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CursorRow", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CursorRow;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CursorRow", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CursorRow = value;
            }
        }
        
        /// <summary>
        /// PortStatus
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x28)]
        public virtual string PortStatus {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("PortStatus", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.PortStatus;
            }
        }

        /// <summary>
        /// DialMode
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x29)]
        public virtual CommStudio.DialMode DialMode {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DialMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.DialMode;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DialMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.DialMode = value;
            }
        }
        
        /// <summary>
        /// DialTimeOut
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x2A)]
        public virtual int DialTimeOut {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DialTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.DialTimeOut;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DialTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.DialTimeOut = value;
            }
        }
        
        /// <summary>
        /// Display
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x2B)]
        public virtual string Display {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Display", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Display = value;
            }
        }
        
        /// <summary>
        /// DisplayLine
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x2C)]
        public virtual string DisplayLine {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DisplayLine", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.DisplayLine = value;
            }
        }

        /// <summary>
        /// Download
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x2D)]
        public virtual string Download {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Download", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Download = value;
            }
        }
        
        /// <summary>
        /// DSRHolding
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x2E)]
        public virtual bool DSRHolding {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DSRHolding", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.DSRHolding;
            }
        }
        
        /// <summary>
        /// DSRTimeOut
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x2F)]
        public virtual int DSRTimeOut {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DSRTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.DSRTimeOut;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DSRTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.DSRTimeOut = value;
            }
        }
        
        /// <summary>
        /// DTRHolding
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x30)]
        public virtual bool DTRHolding {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DTRHolding", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.DTRHolding;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DTRHolding", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.DTRHolding = value;
            }
        }
        
        /// <summary>
        /// Echo
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x31)]
        public virtual bool Echo {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Echo", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Echo;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Echo", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Echo = value;
            }
        }

        /// <summary>
        /// Emulation
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x32)]
        public virtual CommStudio.Emulation Emulation {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Emulation", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Emulation;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Emulation", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Emulation = value;
            }
        }
        
        /// <summary>
        /// EndOfLineMode
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x33)]
        public virtual CommStudio.EndOfLineMode EndOfLineMode {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("EndOfLineMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.EndOfLineMode;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("EndOfLineMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.EndOfLineMode = value;
            }
        }
        
        /// <summary>
        /// FillModemCombo
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x34)]
        public virtual int FillModemCombo {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("FillModemCombo", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.FillModemCombo = value;
            }
        }
        
        /// <summary>
        /// FillModemList
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x35)]
        public virtual int FillModemList {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("FillModemList", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.FillModemList = value;
            }
        }
        
        /// <summary>
        /// ForeColor
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x36)]
        public virtual CommStudio.TerminalColor CtlForeColor {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlForeColor", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ForeColor;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlForeColor", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ForeColor = value;
            }
        }
        
        /// <summary>
        /// Handshaking
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x37)]
        public virtual CommStudio.Handshaking Handshaking {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Handshaking", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Handshaking;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Handshaking", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Handshaking = value;
            }
        }
        
        /// <summary>
        /// HangUp
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x38)]
        public virtual bool HangUp {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HangUp", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.HangUp;
            }
        }
        
        /// <summary>
        /// IgnoreOnComm
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x39)]
        public virtual bool IgnoreOnComm {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("IgnoreOnComm", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.IgnoreOnComm;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("IgnoreOnComm", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.IgnoreOnComm = value;
            }
        }

        /// <summary>
        /// InBufferCount
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x3A)]
        public virtual int InBufferCount {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InBufferCount", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InBufferCount;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InBufferCount", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.InBufferCount = value;
            }
        }
        
        /// <summary>
        /// InBufferSize
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x3B)]
        public virtual int InBufferSize {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InBufferSize", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InBufferSize;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InBufferSize", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.InBufferSize = value;
            }
        }
        
        /// <summary>
        /// InitModem
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x3C)]
        public virtual bool InitModem {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InitModem", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InitModem;
            }
        }
        
        /// <summary>
        /// InitModemForAnswer
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x3D)]
        public virtual bool InitModemForAnswer {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InitModemForAnswer", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InitModemForAnswer;
            }
        }
        
        /// <summary>
        /// InputEcho
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x3E)]
        public virtual bool InputEcho {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InputEcho", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InputEcho;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InputEcho", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.InputEcho = value;
            }
        }
        
        /// <summary>
        /// InputLen
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x3F)]
        public virtual int InputLen {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InputLen", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InputLen;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InputLen", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.InputLen = value;
            }
        }
        
        /// <summary>
        /// Interval
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x40)]
        public virtual int Interval {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Interval", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Interval;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Interval", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Interval = value;
            }
        }
        
        /// <summary>
        /// InTimeOut
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x41)]
        public virtual int InTimeOut {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InTimeOut;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.InTimeOut = value;
            }
        }

        /// <summary>
        /// LookUp
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x42)]
        public virtual int LookUp {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUp", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.LookUp;
            }
        }
        
        /// <summary>
        /// LookUpInput
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x43)]
        public virtual string LookUpInput {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpInput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.LookUpInput;
            }
        }
        
        /// <summary>
        /// LookUpInputLen
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x44)]
        public virtual int LookUpInputLen {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpInputLen", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.LookUpInputLen;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpInputLen", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.LookUpInputLen = value;
            }
        }
        
        /// <summary>
        /// LookUpSeparator
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x45)]
        public virtual string LookUpSeparator {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpSeparator", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.LookUpSeparator;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpSeparator", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.LookUpSeparator = value;
            }
        }
        
        /// <summary>
        /// LookUpText
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x46)]
        public virtual string LookUpText {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpText", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.LookUpText;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpText", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.LookUpText = value;
            }
        }
        
        /// <summary>
        /// LookUpTimeOut
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x47)]
        public virtual int LookUpTimeOut {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.LookUpTimeOut;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LookUpTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.LookUpTimeOut = value;
            }
        }
        
        /// <summary>
        /// ModemAnswerCommand
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x48)]
        public virtual string ModemAnswerCommand {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemAnswerCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ModemAnswerCommand;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemAnswerCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ModemAnswerCommand = value;
            }
        }
        
        /// <summary>
        /// ModemDialPulseCommand
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x49)]
        public virtual string ModemDialPulseCommand {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemDialPulseCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ModemDialPulseCommand;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemDialPulseCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ModemDialPulseCommand = value;
            }
        }
        
        /// <summary>
        /// ModemDialToneCommand
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x4A)]
        public virtual string ModemDialToneCommand {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemDialToneCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ModemDialToneCommand;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemDialToneCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ModemDialToneCommand = value;
            }
        }
        
        /// <summary>
        /// ModemHangUpCommand
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x4B)]
        public virtual string ModemHangUpCommand {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemHangUpCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ModemHangUpCommand;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemHangUpCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ModemHangUpCommand = value;
            }
        }
        
        /// <summary>
        /// ModemIndex
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x4C)]
        public virtual int ModemIndex {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemIndex", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ModemIndex;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemIndex", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ModemIndex = value;
            }
        }
        
        /// <summary>
        /// ModemInitCommand
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x4D)]
        public virtual string ModemInitCommand {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemInitCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ModemInitCommand;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemInitCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ModemInitCommand = value;
            }
        }
        
        /// <summary>
        /// ModemTitle
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x4E)]
        public virtual string ModemTitle {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemTitle", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ModemTitle;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ModemTitle", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ModemTitle = value;
            }
        }
        
        /// <summary>
        /// Notification
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x4F)]
        public virtual int Notification {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Notification", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Notification;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Notification", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Notification = value;
            }
        }
        
        /// <summary>
        /// NullDiscard
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x50)]
        public virtual bool NullDiscard {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("NullDiscard", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.NullDiscard;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("NullDiscard", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.NullDiscard = value;
            }
        }
        
        /// <summary>
        /// OutBufferCount
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x51)]
        public virtual int OutBufferCount {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutBufferCount", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.OutBufferCount;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutBufferCount", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.OutBufferCount = value;
            }
        }
        
        /// <summary>
        /// OutBufferSize
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x52)]
        public virtual int OutBufferSize {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutBufferSize", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.OutBufferSize;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutBufferSize", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.OutBufferSize = value;
            }
        }
        
        /// <summary>
        /// Output
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x53)]
        public virtual object Output {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Output", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Output = value;
            }
        }

        /// <summary>
        /// OutputLine
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x54)]
        public virtual string OutputLine {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutputLine", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.OutputLine = value;
            }
        }
        
        /// <summary>
        /// OutputModem
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x55)]
        public virtual string OutputModem {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutputModem", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.OutputModem = value;
            }
        }
        
        /// <summary>
        /// ParityReplace
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x56)]
        public virtual string ParityReplace {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ParityReplace", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ParityReplace;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ParityReplace", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ParityReplace = value;
            }
        }
        
        /// <summary>
        /// Pause
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x57)]
        public virtual int Pause {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Pause", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Pause = value;
            }
        }
        
        /// <summary>
        /// PortOpen
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x58)]
        public virtual bool PortOpen {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("PortOpen", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.PortOpen;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("PortOpen", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.PortOpen = value;
            }
        }
        
        /// <summary>
        /// Rows
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x59)]
        public virtual int Rows {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Rows", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Rows;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Rows", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Rows = value;
            }
        }
        
        /// <summary>
        /// RThreshold
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x5A)]
        public virtual int RThreshold {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("RThreshold", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.RThreshold;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("RThreshold", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.RThreshold = value;
            }
        }
        
        /// <summary>
        /// RTSEnable
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x5B)]
        public virtual bool RTSEnable {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("RTSEnable", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.RTSEnable;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("RTSEnable", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.RTSEnable = value;
            }
        }

        /// <summary>
        /// ScrollContents
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x5C)]
        public virtual string ScrollContents {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ScrollContents", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }            
                return ocx.ScrollContents;
            }
        }

        /// <summary>
        /// ScrollRows
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x5D)]
        public virtual int ScrollRows {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ScrollRows", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ScrollRows;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ScrollRows", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ScrollRows = value;
            }
        }
        
        /// <summary>
        /// SelLength
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x5E)]
        public virtual int SelLength {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SelLength", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.SelLength;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SelLength", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.SelLength = value;
            }
        }
        
        /// <summary>
        /// SelStart
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x5F)]
        public virtual int SelStart {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SelStart", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.SelStart;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SelStart", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.SelStart = value;
            }
        }
        
        /// <summary>
        /// SelText
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60)]
        public virtual string SelText {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SelText", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.SelText;
            }
        }
        
        /// <summary>
        /// ShutDown
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x61)]
        public virtual bool ShutDown {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ShutDown", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ShutDown;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ShutDown", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ShutDown = value;
            }
        }
        
        /// <summary>
        /// SThreshold
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x62)]
        public virtual int SThreshold {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SThreshold", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.SThreshold;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SThreshold", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.SThreshold = value;
            }
        }
        
        /// <summary>
        /// Upload
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x63)]
        public virtual string Upload {
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Upload", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Upload = value;
            }
        }
        
        /// <summary>
        /// XferDestFilename
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x64)]
        public virtual string XferDestFilename {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferDestFilename", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferDestFilename;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferDestFilename", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.XferDestFilename = value;
            }
        }
        
        /// <summary>
        /// XferFileSize
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x65)]
        public virtual int XferFileSize {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferFileSize", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferFileSize;
            }
        }
        
        /// <summary>
        /// XferMessage
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x66)]
        public virtual string XferMessage {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferMessage", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferMessage;
            }
        }
        
        /// <summary>
        /// XferProtocol
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x67)]
        public virtual CommStudio.XferProtocol XferProtocol {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferProtocol", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferProtocol;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferProtocol", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.XferProtocol = value;
            }
        }
        
        /// <summary>
        /// XferSourceFilename
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68)]
        public virtual string XferSourceFilename {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferSourceFilename", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferSourceFilename;
            }
        }
        
        /// <summary>
        /// XferStatus
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x69)]
        public virtual CommStudio.XferStatus XferStatus {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferStatus", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferStatus;
            }
        }
        
        /// <summary>
        /// XferStatusDialog
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6A)]
        public virtual CommStudio.StatusDialog XferStatusDialog {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferStatusDialog", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferStatusDialog;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferStatusDialog", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.XferStatusDialog = value;
            }
        }
        
        /// <summary>
        /// XferTransferred
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6B)]
        public virtual int XferTransferred {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferTransferred", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferTransferred;
            }
        }
        
        /// <summary>
        /// Input
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6C)]
        public virtual object Input {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Input", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }            
                return ocx.Input;
            }
        }

        /// <summary>
        /// LineInput
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6D)]
        public virtual string LineInput {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("LineInput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }          
                return ocx.LineInput;
            }
        }
        
        /// <summary>
        /// CommID
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6E)]
        public virtual int CommID {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommID", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommID;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommID", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommID = value;
            }
        }
        
        /// <summary>
        /// OutTimeOut
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6F)]
        public virtual int OutTimeOut {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.OutTimeOut;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("OutTimeOut", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.OutTimeOut = value;
            }
        }
        
        /// <summary>
        /// ToolbarVisible
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x70)]
        public virtual bool ToolbarVisible {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ToolbarVisible", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ToolbarVisible;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ToolbarVisible", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ToolbarVisible = value;
            }
        }
        
        /// <summary>
        /// StatusbarVisible
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x71)]
        public virtual bool StatusbarVisible {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("StatusbarVisible", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.StatusbarVisible;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("StatusbarVisible", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.StatusbarVisible = value;
            }
        }
        
        /// <summary>
        /// PhoneNumber
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x72)]
        public virtual string PhoneNumber {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("PhoneNumber", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.PhoneNumber;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("PhoneNumber", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.PhoneNumber = value;
            }
        }
        
        /// <summary>
        /// ProjectFilename
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x73)]
        public virtual string ProjectFilename {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ProjectFilename", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ProjectFilename;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ProjectFilename", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ProjectFilename = value;
            }
        }

        /// <summary>
        /// DialStatusDialog
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x75)]
        public virtual CommStudio.StatusDialog DialStatusDialog {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DialStatusDialog", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.DialStatusDialog;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DialStatusDialog", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.DialStatusDialog = value;
            }
        }
        
        /// <summary>
        /// UseTAPI
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x76)]
        public virtual bool UseTAPI {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("UseTAPI", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.UseTAPI;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("UseTAPI", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.UseTAPI = value;
            }
        }

        /// <summary>
        /// BorderStyle
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x77)]
        public virtual CommStudio.CommBorderStyle BorderStyle {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("BorderStyle", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.BorderStyle;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("BorderStyle", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.BorderStyle = value;
            }
        }
        
        /// <summary>
        /// XferPath
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x78)]
        public virtual string XferPath {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferPath", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.XferPath;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("XferPath", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.XferPath = value;
            }
        }

        /// <summary>
        /// SerialNumber
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x7A)]
        public virtual string SerialNumber {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SerialNumber", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.SerialNumber;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("SerialNumber", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.SerialNumber = value;
            }
        }
        
        /// <summary>
        /// Locations
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x7B)]
        public virtual CommStudio.TapiLocation Locations {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Locations", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Locations;
            }
        }
        
        /// <summary>
        /// AnswerCalls
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x7C)]
        public virtual bool AnswerCalls {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AnswerCalls", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AnswerCalls;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AnswerCalls", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AnswerCalls = value;
            }
        }
        
        /// <summary>
        /// ScriptExtension
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x7D)]
        public virtual CommStudio.ScriptExtension ScriptExtension {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ScriptExtension", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ScriptExtension;
            }
        }
        
        /// <summary>
        /// InputMode
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x7E)]
        public virtual CommStudio.CommInputMode InputMode {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InputMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.InputMode;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("InputMode", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.InputMode = value;
            }
        }
        
        /// <summary>
        /// CommPorts
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x7F)]
        public virtual CommStudio.CommPort CommPorts {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommPorts", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommPorts;
            }
        }
        
        /// <summary>
        /// CtlLocation
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x80)]
        public virtual string CtlLocation {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlLocation", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Location;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlLocation", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Location = value;
            }
        }

        /// <summary>
        /// Config
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x81)]
        public virtual string Config {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Config", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.Config;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("Config", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.Config = value;
            }
        }
        
        /// <summary>
        /// DTREnable
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x83)]
        public virtual bool DTREnable {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DTREnable", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.DTREnable;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DTREnable", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.DTREnable = value;
            }
        }
        
        /// <summary>
        /// CommSpyTransfer
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x84)]
        public virtual bool CommSpyTransfer {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyTransfer", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.CommSpyTransfer;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("CommSpyTransfer", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.CommSpyTransfer = value;
            }
        }

        /// <summary>
        /// AutoZModem
        /// </summary>
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x87)]
        public virtual bool AutoZModem {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoZModem", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.AutoZModem;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("AutoZModem", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.AutoZModem = value;
            }
        }
        
        /// <summary>
        /// ResumeMethod
        /// </summary>
        [global::System.ComponentModel.Browsable(false)]
        [global::System.ComponentModel.DesignerSerializationVisibility(global::System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [global::System.Runtime.InteropServices.DispIdAttribute(0x91)]
        public virtual CommStudio.ResumeMethod ResumeMethod {
            get {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ResumeMethod", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return ocx.ResumeMethod;
            }
            set {
                if ((ocx == null)) {
                    throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ResumeMethod", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                ocx.ResumeMethod = value;
            }
        }

        /// <summary>
        /// Receive
        /// </summary>
        public event System.EventHandler Receive;
        
        /// <summary>
        /// OnClick
        /// </summary>
        public event System.EventHandler ClickEvent;
        
        /// <summary>
        /// OnKeyDown
        /// </summary>
        public event _ISaxCommEvents_KeyDownEventHandler KeyDownEvent;
        
        /// <summary>
        /// OnKeyPress
        /// </summary>
        public event _ISaxCommEvents_KeyPressEventHandler KeyPressEvent;
        
        /// <summary>
        /// OnKeyUp
        /// </summary>
        public event _ISaxCommEvents_KeyUpEventHandler KeyUpEvent;
        
        /// <summary>
        /// Send
        /// </summary>
        public event System.EventHandler Send;
        
        /// <summary>
        /// CTSChanged
        /// </summary>
        public event System.EventHandler CTSChanged;
        
        /// <summary>
        /// DSRChanged
        /// </summary>
        public event System.EventHandler DSRChanged;
        
        /// <summary>
        /// CarrierChanged
        /// </summary>
        public event System.EventHandler CarrierChanged;
        
        /// <summary>
        /// OnRing
        /// </summary>
        public event System.EventHandler Ring;
        
        /// <summary>
        /// AbortFileTransfer
        /// </summary>
        public event System.EventHandler AbortFileTransfer;
        
        /// <summary>
        /// FinishFileTransfer
        /// </summary>
        public event System.EventHandler FinishFileTransfer;
        
        /// <summary>
        /// WaitForFile
        /// </summary>
        public event System.EventHandler WaitForFile;
        
        /// <summary>
        /// PrepareFile
        /// </summary>
        public event System.EventHandler PrepareFile;
        
        /// <summary>
        /// StartFile
        /// </summary>
        public event System.EventHandler StartFile;
        
        /// <summary>
        /// AbortFile
        /// </summary>
        public event System.EventHandler AbortFile;
        
        /// <summary>
        /// FinishFile
        /// </summary>
        public event System.EventHandler FinishFile;
        
        /// <summary>
        /// TransferBlock
        /// </summary>
        public event System.EventHandler TransferBlock;
        
        /// <summary>
        /// OnComm
        /// </summary>
        public event System.EventHandler OnComm;
        
        /// <summary>
        /// Command
        /// </summary>
        public event _ISaxCommEvents_CommandEventHandler Command;
        
        /// <summary>
        /// OnDblClick
        /// </summary>
        public event System.EventHandler DblClick;
        
        /// <summary>
        /// Hide
        /// </summary>
        public event System.EventHandler HideEvent;
        
        /// <summary>
        /// OnPaint
        /// </summary>
        public event System.EventHandler PaintEvent;
        
        /// <summary>
        /// OnShow
        /// </summary>
        public event System.EventHandler ShowEvent;
        
        /// <summary>
        /// OnMouseMove
        /// </summary>
        public event _ISaxCommEvents_MouseMoveEventHandler MouseMoveEvent;
        
        /// <summary>
        /// OnMouseDown
        /// </summary>
        public event _ISaxCommEvents_MouseDownEventHandler MouseDownEvent;
        
        /// <summary>
        /// OnMouseUp
        /// </summary>
        public event _ISaxCommEvents_MouseUpEventHandler MouseUpEvent;
        
        /// <summary>
        /// NewConnection
        /// </summary>
        public event System.EventHandler NewConnection;
        
        /// <summary>
        /// LookUpEvent
        /// </summary>
        public event System.EventHandler LookUpEvent;
        
        /// <summary>
        /// PropertiesDialog
        /// </summary>
        public virtual bool PropertiesDialog() {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("PropertiesDialog", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal =  ocx.PropertiesDialog();
            return retVal;
        }

        /// <summary>
        /// GetPortType
        /// </summary>
        public virtual CommStudio.PortType GetPortType(string portName) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("GetPortType", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            CommStudio.PortType retVal =  ocx.GetPortType(portName);
            return retVal;
        }

        /// <summary>
        /// ShowSysInfo
        /// </summary>
        public virtual void ShowSysInfo() {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ShowSysInfo", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.ShowSysInfo();
        }

        /// <summary>
        /// TranslatePhoneNumber
        /// </summary>
        public virtual string TranslatePhoneNumber(string number) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("TranslatePhoneNumber", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            string retVal =  ocx.TranslatePhoneNumber(number);
            return retVal;
        }

        /// <summary>
        /// ContentsAt
        /// </summary>
        public virtual string ContentsAt(short col, short row, short len) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("ContentsAt", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            string retVal =  ocx.ContentsAt(col, row, len);
            return retVal;
        }

        /// <summary>
        /// HostInputKey
        /// </summary>
        public virtual short HostInputKey() {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HostInputKey", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            short retVal =  ocx.HostInputKey();
            return retVal;
        }

        /// <summary>
        /// HostInput
        /// </summary>
        public virtual string HostInput(short maximumLength) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HostInput", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            string retVal =  ocx.HostInput(maximumLength);
            return retVal;
        }

        /// <summary>
        /// HostInputPassword
        /// </summary>
        public virtual string HostInputPassword(short maximumLength) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HostInputPassword", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            string retVal =  ocx.HostInputPassword(maximumLength);
            return retVal;
        }

        /// <summary>
        /// HostPrint
        /// </summary>
        public virtual void HostPrint(string text) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HostPrint", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.HostPrint(text);
        }

        /// <summary>
        /// HostLocate
        /// </summary>
        public virtual void HostLocate(short row, short col) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HostLocate", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.HostLocate(row, col);
        }

        /// <summary>
        /// HostColor
        /// </summary>
        public virtual void HostColor(CommStudio.TerminalColor foreground, CommStudio.TerminalColor background) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HostColor", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.HostColor(foreground, background);
        }

        /// <summary>
        /// HostCLS
        /// </summary>
        public virtual void HostCLS() {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("HostCLS", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.HostCLS();
        }

        /// <summary>
        /// WaitUntilEndOfTransfer
        /// </summary>
        public virtual bool WaitUntilEndOfTransfer() {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("WaitUntilEndOfTransfer", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal =  ocx.WaitUntilEndOfTransfer();
            return retVal;
        }

        /// <summary>
        /// AllowSending
        /// </summary>
        public virtual void put_AllowSending(bool newVal) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("put_AllowSending", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.put_AllowSending(newVal);
        }

        /// <summary>
        /// DoCommand
        /// </summary>
        public virtual void DoCommand(CommStudio.CommCommand command) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("DoCommand", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.DoCommand(command);
        }

        /// <summary>
        /// CommandState
        /// </summary>
        public virtual CommStudio.CommandState get_CommandState(CommStudio.CommCommand command) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("get_CommandState", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            CommStudio.CommandState retVal =  ocx.get_CommandState(command);
            return retVal;
        }

        /// <summary>
        /// CommandState
        /// </summary>
        public virtual void set_CommandState(CommStudio.CommCommand command, CommStudio.CommandState pVal) {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("set_CommandState", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.set_CommandState(command, pVal);
        }

        /// <summary>
        /// About
        /// </summary>
        public virtual void About() {
            if ((ocx == null)) {
                throw new global::System.Windows.Forms.AxHost.InvalidActiveXStateException("About", global::System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            ocx.About();
        }
        
        /// <summary>
        /// CreateSink
        /// </summary>
        protected override void CreateSink() {
            // Create an instance of the listener class
            try {
                eventMulticaster = new AxSaxCommEventMulticaster(this);
                cookie = new global::System.Windows.Forms.AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(CommStudio._ISaxCommEvents));
            }
            catch (global::System.Exception ) {
            }
        }

        /// <summary>
        /// DetachSink
        /// </summary>
        protected override void DetachSink() {
            try {
                cookie.Disconnect();
            }
            catch (global::System.Exception ) {
            }
        }
        
        /// <summary>
        /// AttachInterfaces
        /// </summary>
        protected override void AttachInterfaces() {
            try {
                ocx = ((CommStudio.ISaxComm)(this.GetOcx()));
            }
            catch (global::System.Exception ) {
            }
        }

        // Mono's AxHost never creates the control (its CreateHandle throws off Windows): the stand-in is created here, advised to the multicaster.
        protected override void CreateHandle() {
            if (ocx == null) ocx = new CommStudio.SaxComm(eventMulticaster = new AxSaxCommEventMulticaster(this));
        }
        
        /// <summary>
        /// OnReceive
        /// </summary>
        internal void RaiseOnReceive(object sender, global::System.EventArgs e) {
            if ((Receive != null)) {
                Receive(sender, e);
            }
        }
        
        /// <summary>
        /// OnClickEvent
        /// </summary>
        internal void RaiseOnClickEvent(object sender, global::System.EventArgs e) {
            if ((ClickEvent != null)) {
                ClickEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnKeyDownEvent
        /// </summary>
        internal void RaiseOnKeyDownEvent(object sender, _ISaxCommEvents_KeyDownEvent e) {
            if ((this.KeyDownEvent != null)) {
                this.KeyDownEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnKeyPressEvent
        /// </summary>
        internal void RaiseOnKeyPressEvent(object sender, _ISaxCommEvents_KeyPressEvent e) {
            if ((this.KeyPressEvent != null)) {
                this.KeyPressEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnKeyUpEvent
        /// </summary>
        internal void RaiseOnKeyUpEvent(object sender, _ISaxCommEvents_KeyUpEvent e) {
            if ((this.KeyUpEvent != null)) {
                this.KeyUpEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnSend
        /// </summary>
        internal void RaiseOnSend(object sender, global::System.EventArgs e) {
            if ((Send != null)) {
                Send(sender, e);
            }
        }
        
        /// <summary>
        /// OnCTSChanged
        /// </summary>
        internal void RaiseOnCTSChanged(object sender, global::System.EventArgs e) {
            if ((CTSChanged != null)) {
                CTSChanged(sender, e);
            }
        }
        
        /// <summary>
        /// OnDSRChanged
        /// </summary>
        internal void RaiseOnDSRChanged(object sender, global::System.EventArgs e) {
            if ((DSRChanged != null)) {
                DSRChanged(sender, e);
            }
        }
        
        /// <summary>
        /// OnCarrierChanged
        /// </summary>
        internal void RaiseOnCarrierChanged(object sender, global::System.EventArgs e) {
            if ((CarrierChanged != null)) {
                CarrierChanged(sender, e);
            }
        }
        
        /// <summary>
        /// OnRingEvent
        /// </summary>
        internal void RaiseOnRing(object sender, global::System.EventArgs e) {
            if ((Ring != null)) {
                Ring(sender, e);
            }
        }
        
        /// <summary>
        /// OnAbortFileTransfer
        /// </summary>
        internal void RaiseOnAbortFileTransfer(object sender, global::System.EventArgs e) {
            if ((AbortFileTransfer != null)) {
                AbortFileTransfer(sender, e);
            }
        }
        
        /// <summary>
        /// OnFinishFileTransfer
        /// </summary>
        internal void RaiseOnFinishFileTransfer(object sender, global::System.EventArgs e) {
            if ((FinishFileTransfer != null)) {
                FinishFileTransfer(sender, e);
            }
        }
        
        /// <summary>
        /// OnWaitForFile
        /// </summary>
        internal void RaiseOnWaitForFile(object sender, global::System.EventArgs e) {
            if ((WaitForFile != null)) {
                WaitForFile(sender, e);
            }
        }
        
        /// <summary>
        /// OnPrepareFile
        /// </summary>
        internal void RaiseOnPrepareFile(object sender, global::System.EventArgs e) {
            if ((PrepareFile != null)) {
                PrepareFile(sender, e);
            }
        }
        
        /// <summary>
        /// OnStartFile
        /// </summary>
        internal void RaiseOnStartFile(object sender, global::System.EventArgs e) {
            if ((StartFile != null)) {
                StartFile(sender, e);
            }
        }
        
        /// <summary>
        /// OnAbortFile
        /// </summary>
        internal void RaiseOnAbortFile(object sender, global::System.EventArgs e) {
            if ((AbortFile != null)) {
                AbortFile(sender, e);
            }
        }
        
        /// <summary>
        /// OnFinishFile
        /// </summary>
        internal void RaiseOnFinishFile(object sender, global::System.EventArgs e) {
            if ((FinishFile != null)) {
                FinishFile(sender, e);
            }
        }
        
        /// <summary>
        /// OnTransferBlock
        /// </summary>
        internal void RaiseOnTransferBlock(object sender, global::System.EventArgs e) {
            if ((TransferBlock != null)) {
                TransferBlock(sender, e);
            }
        }
        
        /// <summary>
        /// OnOnCommEvent
        /// </summary>
        internal void RaiseOnOnComm(object sender, global::System.EventArgs e) {
            if ((OnComm != null)) {
                OnComm(sender, e);
            }
        }
        
        /// <summary>
        /// OnCommand
        /// </summary>
        internal void RaiseOnCommand(object sender, _ISaxCommEvents_CommandEvent e) {
            if ((this.Command != null)) {
                this.Command(sender, e);
            }
        }
        
        /// <summary>
        /// OnDblClickEvent
        /// </summary>
        internal void RaiseOnDblClick(object sender, global::System.EventArgs e) {
            if ((DblClick != null)) {
                DblClick(sender, e);
            }
        }
        
        /// <summary>
        /// OnHideEvent
        /// </summary>
        internal void RaiseOnHideEvent(object sender, global::System.EventArgs e) {
            if ((HideEvent != null)) {
                HideEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnPaintEvent
        /// </summary>
        internal void RaiseOnPaintEvent(object sender, global::System.EventArgs e) {
            if ((PaintEvent != null)) {
                PaintEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnShowEvent
        /// </summary>
        internal void RaiseOnShowEvent(object sender, global::System.EventArgs e) {
            if ((ShowEvent != null)) {
                ShowEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnMouseMoveEvent
        /// </summary>
        internal void RaiseOnMouseMoveEvent(object sender, _ISaxCommEvents_MouseMoveEvent e) {
            if ((this.MouseMoveEvent != null)) {
                this.MouseMoveEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnMouseDownEvent
        /// </summary>
        internal void RaiseOnMouseDownEvent(object sender, _ISaxCommEvents_MouseDownEvent e) {
            if ((this.MouseDownEvent != null)) {
                this.MouseDownEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnMouseUpEvent
        /// </summary>
        internal void RaiseOnMouseUpEvent(object sender, _ISaxCommEvents_MouseUpEvent e) {
            if ((this.MouseUpEvent != null)) {
                this.MouseUpEvent(sender, e);
            }
        }
        
        /// <summary>
        /// OnNewConnection
        /// </summary>
        internal void RaiseOnNewConnection(object sender, global::System.EventArgs e) {
            if ((NewConnection != null)) {
                NewConnection(sender, e);
            }
        }
        
        /// <summary>
        /// OnLookUpEvent
        /// </summary>
        internal void RaiseOnLookUpEvent(object sender, global::System.EventArgs e) {
            if ((LookUpEvent != null)) {
                LookUpEvent(sender, e);
            }
        }
    }

    /// <summary>
    /// Handler for OnKeyDown
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public delegate void _ISaxCommEvents_KeyDownEventHandler(object sender, _ISaxCommEvents_KeyDownEvent e);

    /// <summary>
    /// Class containing event parameters and supporting property access for OnKeyDown event
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class _ISaxCommEvents_KeyDownEvent : global::System.EventArgs {
        
        // ParamPropSpecs[0] - Type: System.Int16 , VarName: __unnamed0 , Modifiers: outvar
        private System.Int16 _zkeyCode;
        
        // ParamPropSpecs[1] - Type: System.Int16 , VarName: __unnamed1 , Modifiers: var
        private System.Int16 _zShift;
        
        // ParamPropSpecs[2] - Type: System.Int16 , VarName: __unnamed2 , Modifiers: outvar
        private System.Int16 _zCancel;
        
        // no event context available
        
        /// <summary>
        /// Constructor
        ///</summary>
        public _ISaxCommEvents_KeyDownEvent(ref System.Int16 _zkeyCode, ref System.Int16 zShift, ref System.Int16 _zCancel) {
            this._zkeyCode = _zkeyCode;
            this._zShift = zShift;
            this._zCancel = _zCancel;
        }
        
        public virtual System.Int16 zkeyCode {
            get {
                return _zkeyCode;
            }
        }
        
        public virtual System.Int16 zShift {
            get {
                return _zShift;
            }
        }
        
        public virtual System.Int16 zCancel {
            get {
                return _zCancel;
            }
        }
    }

    /// <summary>
    /// Handler for OnKeyPress
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public delegate void _ISaxCommEvents_KeyPressEventHandler(object sender, _ISaxCommEvents_KeyPressEvent e);

    /// <summary>
    /// Class containing event parameters and supporting property access for OnKeyPress event
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class _ISaxCommEvents_KeyPressEvent : global::System.EventArgs {
        
        // ParamPropSpecs[0] - Type: System.Int16 , VarName: __unnamed0 , Modifiers: outvar
        private System.Int16 _zkeyAscii;
        
        // no event context available
        
        /// <summary>
        /// Constructor
        ///</summary>
        public _ISaxCommEvents_KeyPressEvent(ref System.Int16 _zkeyAscii) {
            this._zkeyAscii = _zkeyAscii;
        }
        
        public virtual System.Int16 zkeyAscii {
            get {
                return _zkeyAscii;
            }
        }
    }

    /// <summary>
    /// Handler for OnKeyUp
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public delegate void _ISaxCommEvents_KeyUpEventHandler(object sender, _ISaxCommEvents_KeyUpEvent e);

    /// <summary>
    /// Class containing event parameters and supporting property access for OnKeyUp event
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class _ISaxCommEvents_KeyUpEvent : global::System.EventArgs {
        
        // ParamPropSpecs[0] - Type: System.Int16 , VarName: __unnamed0 , Modifiers: outvar
        private System.Int16 _zkeyCode;
        
        // ParamPropSpecs[1] - Type: System.Int16 , VarName: __unnamed1 , Modifiers: var
        private System.Int16 _zShift;
        
        // no event context available
        
        /// <summary>
        /// Constructor
        ///</summary>
        public _ISaxCommEvents_KeyUpEvent(ref System.Int16 _zkeyCode, ref System.Int16 zShift) {
            this._zkeyCode = _zkeyCode;
            this._zShift = zShift;
        }
        
        public virtual System.Int16 zkeyCode {
            get {
                return _zkeyCode;
            }
        }
        
        public virtual System.Int16 zShift {
            get {
                return _zShift;
            }
        }
    }

    /// <summary>
    /// Handler for OnCommand
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public delegate void _ISaxCommEvents_CommandEventHandler(object sender, _ISaxCommEvents_CommandEvent e);

    /// <summary>
    /// Class containing event parameters and supporting property access for OnCommand event
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class _ISaxCommEvents_CommandEvent : global::System.EventArgs {
        
        // ParamPropSpecs[0] - Type: CommStudio.CommCommand , VarName: __unnamed0 , Modifiers: var
        private CommStudio.CommCommand _command;
        
        // ParamPropSpecs[1] - Type: CommStudio.CommandState , VarName: __unnamed1 , Modifiers: var
        private CommStudio.CommandState _state;
        
        // no event context available
        
        /// <summary>
        /// Constructor
        ///</summary>
        public _ISaxCommEvents_CommandEvent(CommStudio.CommCommand _command, CommStudio.CommandState _state) {
            this._command = _command;
            this._state = _state;
        }
        
        public virtual CommStudio.CommCommand Command {
            get {
                return _command;
            }
        }
        
        public virtual CommStudio.CommandState state {
            get {
                return _state;
            }
        }
    }

    /// <summary>
    /// Handler for OnMouseMove
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public delegate void _ISaxCommEvents_MouseMoveEventHandler(object sender, _ISaxCommEvents_MouseMoveEvent e);

    /// <summary>
    /// Class containing event parameters and supporting property access for OnMouseMove event
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class _ISaxCommEvents_MouseMoveEvent : global::System.EventArgs {
        
        // ParamPropSpecs[0] - Type: System.Int16 , VarName: __unnamed0 , Modifiers: var
        private System.Int16 _zButton;
        
        // ParamPropSpecs[1] - Type: System.Int16 , VarName: __unnamed1 , Modifiers: var
        private System.Int16 _zShift;
        
        // ParamPropSpecs[2] - Type: System.Single , VarName: __unnamed2 , Modifiers: var
        private float _zx;
        
        // ParamPropSpecs[3] - Type: System.Single , VarName: __unnamed3 , Modifiers: var
        private float _zy;
        
        // no event context available
        
        /// <summary>
        /// Constructor
        ///</summary>
        public _ISaxCommEvents_MouseMoveEvent(ref System.Int16 _zButton, ref System.Int16 zShift, ref float _zx, ref float _zy) {
            this._zButton = _zButton;
            this._zShift = zShift;
            this._zx = _zx;
            this._zy = _zy;
        }
        
        public virtual System.Int16 zButton {
            get {
                return _zButton;
            }
        }
        
        public virtual System.Int16 zShift {
            get {
                return _zShift;
            }
        }
        
        public virtual float zx {
            get {
                return _zx;
            }
        }
        
        public virtual float zy {
            get {
                return _zy;
            }
        }
    }

    /// <summary>
    /// Handler for OnMouseDown
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public delegate void _ISaxCommEvents_MouseDownEventHandler(object sender, _ISaxCommEvents_MouseDownEvent e);

    /// <summary>
    /// Class containing event parameters and supporting property access for OnMouseDown event
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class _ISaxCommEvents_MouseDownEvent : global::System.EventArgs {
        
        // ParamPropSpecs[0] - Type: System.Int16 , VarName: __unnamed0 , Modifiers: var
        private System.Int16 _zButton;
        
        // ParamPropSpecs[1] - Type: System.Int16 , VarName: __unnamed1 , Modifiers: var
        private System.Int16 _zShift;
        
        // ParamPropSpecs[2] - Type: System.Single , VarName: __unnamed2 , Modifiers: var
        private float _zx;
        
        // ParamPropSpecs[3] - Type: System.Single , VarName: __unnamed3 , Modifiers: var
        private float _zy;
        
        // no event context available
        
        /// <summary>
        /// Constructor
        ///</summary>
        public _ISaxCommEvents_MouseDownEvent(ref System.Int16 _zButton, ref System.Int16 zShift, ref float _zx, ref float _zy) {
            this._zButton = _zButton;
            this._zShift = zShift;
            this._zx = _zx;
            this._zy = _zy;
        }
        
        public virtual System.Int16 zButton {
            get {
                return _zButton;
            }
        }
        
        public virtual System.Int16 zShift {
            get {
                return _zShift;
            }
        }
        
        public virtual float zx {
            get {
                return _zx;
            }
        }
        
        public virtual float zy {
            get {
                return _zy;
            }
        }
    }

    /// <summary>
    /// Handler for OnMouseUp
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public delegate void _ISaxCommEvents_MouseUpEventHandler(object sender, _ISaxCommEvents_MouseUpEvent e);

    /// <summary>
    /// Class containing event parameters and supporting property access for OnMouseUp event
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class _ISaxCommEvents_MouseUpEvent : global::System.EventArgs {
        
        // ParamPropSpecs[0] - Type: System.Int16 , VarName: __unnamed0 , Modifiers: var
        private System.Int16 _zButton;
        
        // ParamPropSpecs[1] - Type: System.Int16 , VarName: __unnamed1 , Modifiers: var
        private System.Int16 _zShift;
        
        // ParamPropSpecs[2] - Type: System.Single , VarName: __unnamed2 , Modifiers: var
        private float _zx;
        
        // ParamPropSpecs[3] - Type: System.Single , VarName: __unnamed3 , Modifiers: var
        private float _zy;
        
        // no event context available
        
        /// <summary>
        /// Constructor
        ///</summary>
        public _ISaxCommEvents_MouseUpEvent(ref System.Int16 _zButton, ref System.Int16 zShift, ref float _zx, ref float _zy) {
            this._zButton = _zButton;
            this._zShift = zShift;
            this._zx = _zx;
            this._zy = _zy;
        }
        
        public virtual System.Int16 zButton {
            get {
                return _zButton;
            }
        }
        
        public virtual System.Int16 zShift {
            get {
                return _zShift;
            }
        }
        
        public virtual float zx {
            get {
                return _zx;
            }
        }
        
        public virtual float zy {
            get {
                return _zy;
            }
        }
    }

    /// <summary>
    ///Event multicaster for control SaxComm
    ///</summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    public class AxSaxCommEventMulticaster : CommStudio._ISaxCommEvents {
        
        private AxSaxComm parent;
        
        /// <summary>
        ///Constructor
        ///</summary>
        public AxSaxCommEventMulticaster(AxSaxComm parent) {
            this.parent = parent;
        }
        
        /// <summary>
        /// OnReceive
        ///</summary>
        public virtual void OnReceive() {
            parent.RaiseOnReceive(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnClickEvent
        ///</summary>
        public virtual void OnClickEvent() {
            parent.RaiseOnClickEvent(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnKeyDownEvent
        ///</summary>
        public virtual void OnKeyDownEvent(ref System.Int16 _zkeyCode, ref System.Int16 zShift, ref System.Int16 _zCancel) {
            _ISaxCommEvents_KeyDownEvent e = new _ISaxCommEvents_KeyDownEvent(ref _zkeyCode, ref zShift, ref _zCancel);
            parent.RaiseOnKeyDownEvent(parent, e);
        }
        
        /// <summary>
        /// OnKeyPressEvent
        ///</summary>
        public virtual void OnKeyPressEvent(ref System.Int16 _zkeyAscii) {
            _ISaxCommEvents_KeyPressEvent e = new _ISaxCommEvents_KeyPressEvent(ref _zkeyAscii);
            parent.RaiseOnKeyPressEvent(parent, e);
        }
        
        /// <summary>
        /// OnKeyUpEvent
        ///</summary>
        public virtual void OnKeyUpEvent(ref System.Int16 _zkeyCode, ref System.Int16 zShift) {
            _ISaxCommEvents_KeyUpEvent e = new _ISaxCommEvents_KeyUpEvent(ref _zkeyCode, ref zShift);
            parent.RaiseOnKeyUpEvent(parent, e);
        }
        
        /// <summary>
        /// OnSend
        ///</summary>
        public virtual void OnSend() {
            parent.RaiseOnSend(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnCTSChanged
        ///</summary>
        public virtual void OnCTSChanged() {
            parent.RaiseOnCTSChanged(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnDSRChanged
        ///</summary>
        public virtual void OnDSRChanged() {
            parent.RaiseOnDSRChanged(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnCarrierChanged
        ///</summary>
        public virtual void OnCarrierChanged() {
            parent.RaiseOnCarrierChanged(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnRingEvent
        ///</summary>
        public virtual void OnRing() {
            parent.RaiseOnRing(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnAbortFileTransfer
        ///</summary>
        public virtual void OnAbortFileTransfer() {
            parent.RaiseOnAbortFileTransfer(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnFinishFileTransfer
        ///</summary>
        public virtual void OnFinishFileTransfer() {
            parent.RaiseOnFinishFileTransfer(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnWaitForFile
        ///</summary>
        public virtual void OnWaitForFile() {
            parent.RaiseOnWaitForFile(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnPrepareFile
        ///</summary>
        public virtual void OnPrepareFile() {
            parent.RaiseOnPrepareFile(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnStartFile
        ///</summary>
        public virtual void OnStartFile() {
            parent.RaiseOnStartFile(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnAbortFile
        ///</summary>
        public virtual void OnAbortFile() {
            parent.RaiseOnAbortFile(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnFinishFile
        ///</summary>
        public virtual void OnFinishFile() {
            parent.RaiseOnFinishFile(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnTransferBlock
        ///</summary>
        public virtual void OnTransferBlock() {
            parent.RaiseOnTransferBlock(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnOnCommEvent
        ///</summary>
        public virtual void OnOnComm() {
            parent.RaiseOnOnComm(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnCommand
        ///</summary>
        public virtual void OnCommand(CommStudio.CommCommand command, CommStudio.CommandState state) {
            _ISaxCommEvents_CommandEvent e = new _ISaxCommEvents_CommandEvent(command, state);
            parent.RaiseOnCommand(parent, e);
        }
        
        /// <summary>
        /// OnDblClickEvent
        ///</summary>
        public virtual void OnDblClick() {
            parent.RaiseOnDblClick(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnHideEvent
        ///</summary>
        public virtual void OnHideEvent() {
            parent.RaiseOnHideEvent(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnPaintEvent
        ///</summary>
        public virtual void OnPaintEvent() {
            parent.RaiseOnPaintEvent(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnShowEvent
        ///</summary>
        public virtual void OnShowEvent() {
            parent.RaiseOnShowEvent(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnMouseMoveEvent
        ///</summary>
        public virtual void OnMouseMoveEvent(ref System.Int16 _zButton, ref System.Int16 zShift, ref float _zx, ref float _zy) {
            _ISaxCommEvents_MouseMoveEvent e = new _ISaxCommEvents_MouseMoveEvent(ref _zButton, ref zShift, ref _zx, ref _zy);
            parent.RaiseOnMouseMoveEvent(parent, e);
        }
        
        /// <summary>
        /// OnMouseDownEvent
        ///</summary>
        public virtual void OnMouseDownEvent(ref System.Int16 _zButton, ref System.Int16 zShift, ref float _zx, ref float _zy) {
            _ISaxCommEvents_MouseDownEvent e = new _ISaxCommEvents_MouseDownEvent(ref _zButton, ref zShift, ref _zx, ref _zy);
            parent.RaiseOnMouseDownEvent(parent, e);
        }
        
        /// <summary>
        /// OnMouseUpEvent
        ///</summary>
        public virtual void OnMouseUpEvent(ref System.Int16 _zButton, ref System.Int16 zShift, ref float _zx, ref float _zy) {
            _ISaxCommEvents_MouseUpEvent e = new _ISaxCommEvents_MouseUpEvent(ref _zButton, ref zShift, ref _zx, ref _zy);
            parent.RaiseOnMouseUpEvent(parent, e);
        }
        
        /// <summary>
        /// OnNewConnection
        ///</summary>
        public virtual void OnNewConnection() {
            parent.RaiseOnNewConnection(parent, new global::System.EventArgs());
        }
        
        /// <summary>
        /// OnLookUpEvent
        ///</summary>
        public virtual void OnLookUpEvent() {
            parent.RaiseOnLookUpEvent(parent, new global::System.EventArgs());
        }
    }
}
