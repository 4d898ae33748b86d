#pragma warning disable 1591

namespace AxCommStudio {

    /// <summary>
    ///Support class for the ISaxCommEvents_Event.KeyDown event.
    ///</summary>
    /// <remarks>
    ///This class is used for converting the RCW dispinterface method signature into the .net event signature.
    ///</remarks>
    public class _ISaxCommEvents_KeyDownEvent {
        /// <summary>
        /// Public fields rather than properties are used so the wrapper can pass each one by
        /// reference back to the dispinterface call, letting a handler's change reach the control.
        /// </summary>
        public short keycode;
        /// <summary>
        /// Modifier key state from the control, kept as the raw short passed through the event.
        /// </summary>
        public short shift;

        public _ISaxCommEvents_KeyDownEvent (short keycode, short shift) {
            this.keycode = keycode;
            this.shift = shift;
        }
    }

    /// <summary>
    ///Support class for the ISaxCommEvents_Event.KeyPress event.
    ///</summary>
    /// <remarks>
    ///This class is used for converting the RCW dispinterface method signature into the .net event signature.
    ///</remarks>
    public class _ISaxCommEvents_KeyPressEvent {
        /// <summary>
        /// Holds the character code as a 16-bit value; a handler that changes it alters what the
        /// control receives, and setting it to zero is the usual way to swallow the key.
        /// </summary>
        public short keyAscii;

        public _ISaxCommEvents_KeyPressEvent (short keyAscii) {
            this.keyAscii = keyAscii;
        }
    }

    /// <summary>
    ///Support class for the ISaxCommEvents_Event.KeyUp event.
    ///</summary>
    /// <remarks>
    ///This class is used for converting the RCW dispinterface method signature into the .net event signature.
    ///</remarks>
    public class _ISaxCommEvents_KeyUpEvent {
        public short keycode;
        public short shift;

        public _ISaxCommEvents_KeyUpEvent (short keycode, short shift) {
            this.keycode = keycode;
            this.shift = shift;
        }
    }

    /// <summary>
    ///Support class for the ISaxCommEvents_Event.Command event.
    ///</summary>
    /// <remarks>
    ///This class is used for converting the RCW dispinterface method signature into the .net event signature.
    ///</remarks>
    public class _ISaxCommEvents_CommandEvent {
        /// <summary>
        /// Set once by the constructor; the CommCommand value is defined by the CommStudio interop
        /// assembly.
        /// </summary>
        public CommStudio.CommCommand command;
        /// <summary>
        /// Defaults to false and is not set by the constructor; a handler sets it to true to
        /// request that the command be cancelled, so the raising wrapper must read it back after
        /// all handlers have run.
        /// </summary>
        public bool cancel;

        public _ISaxCommEvents_CommandEvent (CommStudio.CommCommand command) {
            this.command = command;
        }
    }

    /// <summary>
    ///Support class for the ISaxCommEvents_Event.MouseMove event.
    ///</summary>
    /// <remarks>
    ///This class is used for converting the RCW dispinterface method signature into the .net event signature.
    ///</remarks>
    public class _ISaxCommEvents_MouseMoveEvent {
        public short button;
        public short shift;
        /// <summary>
        /// Coordinates come straight from the control as floats in its own units, with no
        /// conversion to Windows Forms pixel values.
        /// </summary>
        public float x;
        public float y;

        /// <summary>
        /// Unlike the key and command classes, the mouse classes take no constructor arguments; the
        /// raising code must assign button, shift, x and y before invoking handlers, or handlers
        /// see zeros.
        /// </summary>
        public _ISaxCommEvents_MouseMoveEvent() {
        }
    }

    /// <summary>
    ///Support class for the ISaxCommEvents_Event.MouseDown event.
    ///</summary>
    /// <remarks>
    ///This class is used for converting the RCW dispinterface method signature into the .net event signature.
    ///</remarks>
    public class _ISaxCommEvents_MouseDownEvent {
        public short button;
        public short shift;
        public float x;
        public float y;

        public _ISaxCommEvents_MouseDownEvent() {
        }
    }

    /// <summary>
    ///Support class for the ISaxCommEvents_Event.MouseUp event.
    ///</summary>
    /// <remarks>
    ///This class is used for converting the RCW dispinterface method signature into the .net event signature.
    ///</remarks>
    public class _ISaxCommEvents_MouseUpEvent {
        public short button;
        public short shift;
        public float x;
        public float y;

        public _ISaxCommEvents_MouseUpEvent() {
        }
    }

    /// <summary>
    ///Represents the method that will handle the Command event of a ISaxCommEvents_Event class.
    ///</summary>
    public delegate void _ISaxCommEvents_CommandEventHandler(object sender, _ISaxCommEvents_CommandEvent e);

    /// <summary>
    ///Represents the method that will handle the KeyDown event of a ISaxCommEvents_Event class.
    ///</summary>
    public delegate void _ISaxCommEvents_KeyDownEventHandler(object sender, _ISaxCommEvents_KeyDownEvent e);

    /// <summary>
    ///Represents the method that will handle the KeyPress event of a ISaxCommEvents_Event class.
    ///</summary>
    public delegate void _ISaxCommEvents_KeyPressEventHandler(object sender, _ISaxCommEvents_KeyPressEvent e);

    /// <summary>
    ///Represents the method that will handle the KeyUp event of a ISaxCommEvents_Event class.
    ///</summary>
    public delegate void _ISaxCommEvents_KeyUpEventHandler(object sender, _ISaxCommEvents_KeyUpEvent e);

    /// <summary>
    ///Represents the method that will handle the MouseDown event of a ISaxCommEvents_Event class.
    ///</summary>
    public delegate void _ISaxCommEvents_MouseDownEventHandler(object sender, _ISaxCommEvents_MouseDownEvent e);

    /// <summary>
    ///Represents the method that will handle the MouseMove event of a ISaxCommEvents_Event class.
    ///</summary>
    public delegate void _ISaxCommEvents_MouseMoveEventHandler(object sender, _ISaxCommEvents_MouseMoveEvent e);

    /// <summary>
    ///Represents the method that will handle the MouseUp event of a ISaxCommEvents_Event class.
    ///</summary>
    public delegate void _ISaxCommEvents_MouseUpEventHandler(object sender, _ISaxCommEvents_MouseUpEvent e);
}
#pragma warning restore 1591
