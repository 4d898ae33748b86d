/*
 * Receives event callbacks from the CommStudio COM control through the _ISaxCommEvents interface
 * and hands each one to the AxSaxComm wrapper given to the constructor. Each callback builds an
 * event-args object, calls one RaiseOn... method on that parent with the parent itself as sender,
 * and then returns. Callbacks with ref or out parameters copy the args fields back after the raise
 * call, so values set by handlers reach the COM caller. The parent reference is the only state,
 * and every callback uses it.
 */
namespace AxCommStudio
{
    /// <summary>
    /// ClassInterfaceType.None stops COM from generating a class interface, so COM reaches this
    /// object only through the interfaces it implements, here _ISaxCommEvents.
    /// </summary>
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxSaxCommEventMulticaster : CommStudio._ISaxCommEvents
    {
        /// <summary>
        /// This is assigned once in the constructor, and every callback calls through it, so it
        /// must be non-null before the control fires any event.
        /// </summary>
        private AxSaxComm parent;

        public AxSaxCommEventMulticaster(AxSaxComm parent)
        {
            this.parent = parent;
        }

        public virtual void Receive()
        {
            // Callbacks without parameters pass a plain EventArgs, and the sender is the wrapper
            // rather than this multicaster, so handlers see the control they subscribed to.
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnReceive(parent, e);
        }

        public virtual void Click()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnClickEvent(parent, e);
        }

        public virtual void KeyDown(ref short keycode, ref short shift)
        {
            // The args object starts with the incoming keycode and shift, and the ref parameters
            // are then overwritten from it. For example, if a handler sets e.keycode to 0, the COM
            // caller sees 0.
            _ISaxCommEvents_KeyDownEvent e = new _ISaxCommEvents_KeyDownEvent(keycode, shift);
            this.parent.RaiseOnKeyDownEvent(parent, e);
            keycode = e.keycode;
            shift = e.shift;
        }

        public virtual void KeyPress(ref short keyAscii)
        {
            // This follows the same write-back pattern as KeyDown, with only keyAscii passed in
            // and returned.
            _ISaxCommEvents_KeyPressEvent e = new _ISaxCommEvents_KeyPressEvent(keyAscii);
            this.parent.RaiseOnKeyPressEvent(parent, e);
            keyAscii = e.keyAscii;
        }

        public virtual void KeyUp(ref short keycode, ref short shift)
        {
            // The incoming keycode and shift go into the args object, and whatever the handlers
            // leave in those fields is returned through the ref parameters.
            _ISaxCommEvents_KeyUpEvent e = new _ISaxCommEvents_KeyUpEvent(keycode, shift);
            this.parent.RaiseOnKeyUpEvent(parent, e);
            keycode = e.keycode;
            shift = e.shift;
        }

        public virtual void Send()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnSend(parent, e);
        }

        public virtual void CTSChanged()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnCTSChanged(parent, e);
        }

        public virtual void DSRChanged()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnDSRChanged(parent, e);
        }

        public virtual void CarrierChanged()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnCarrierChanged(parent, e);
        }

        public virtual void Ring()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnRing(parent, e);
        }

        public virtual void AbortFileTransfer()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnAbortFileTransfer(parent, e);
        }

        public virtual void FinishFileTransfer()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnFinishFileTransfer(parent, e);
        }

        public virtual void WaitForFile()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnWaitForFile(parent, e);
        }

        public virtual void PrepareFile()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnPrepareFile(parent, e);
        }

        public virtual void StartFile()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnStartFile(parent, e);
        }

        public virtual void AbortFile()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnAbortFile(parent, e);
        }

        public virtual void FinishFile()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnFinishFile(parent, e);
        }

        public virtual void TransferBlock()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnTransferBlock(parent, e);
        }

        public virtual void OnComm()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnOnComm(parent, e);
        }

        public virtual void Command(CommStudio.CommCommand command, out bool cancel)
        {
            // Only the command goes into the args object. The out parameter cancel gets whatever
            // e.cancel holds once RaiseOnCommand returns.
            _ISaxCommEvents_CommandEvent e = new _ISaxCommEvents_CommandEvent(command);
            this.parent.RaiseOnCommand(parent, e);
            cancel = e.cancel;
        }

        public virtual void DblClick()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnDblClick(parent, e);
        }

        /// <summary>
        /// Click, KeyDown, KeyPress, KeyUp, Hide, Paint, Show, the three mouse callbacks and LookUp
        /// forward to RaiseOn...Event methods, while the other callbacks use RaiseOn plus the
        /// callback name.
        /// </summary>
        public virtual void Hide()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnHideEvent(parent, e);
        }

        public virtual void Paint()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnPaintEvent(parent, e);
        }

        public virtual void Show()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnShowEvent(parent, e);
        }

        public virtual void MouseMove(out short button, out short shift, out float x, out float y)
        {
            // All four parameters are out, so nothing flows in. The args object is built with no
            // arguments, and button, shift, x and y come from its fields after the handlers run.
            _ISaxCommEvents_MouseMoveEvent e = new _ISaxCommEvents_MouseMoveEvent();
            this.parent.RaiseOnMouseMoveEvent(parent, e);
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }

        public virtual void MouseDown(out short button, out short shift, out float x, out float y)
        {
            // This uses the same out-only pattern as MouseMove. Every returned value is read from
            // the args object after RaiseOnMouseDownEvent.
            _ISaxCommEvents_MouseDownEvent e = new _ISaxCommEvents_MouseDownEvent();
            this.parent.RaiseOnMouseDownEvent(parent, e);
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }

        public virtual void MouseUp(out short button, out short shift, out float x, out float y)
        {
            // As with MouseMove and MouseDown, the COM caller receives the args fields as they
            // stand after RaiseOnMouseUpEvent.
            _ISaxCommEvents_MouseUpEvent e = new _ISaxCommEvents_MouseUpEvent();
            this.parent.RaiseOnMouseUpEvent(parent, e);
            button = e.button;
            shift = e.shift;
            x = e.x;
            y = e.y;
        }

        public virtual void NewConnection()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            this.parent.RaiseOnNewConnection(parent, e);
        }

        public virtual void LookUp()
        {
            global::System.EventArgs e = new global::System.EventArgs();
            // Like the other parameterless callbacks, LookUp passes a fresh EventArgs and returns
            // nothing to the caller.
            this.parent.RaiseOnLookUpEvent(parent, e);
        }
    }
}
