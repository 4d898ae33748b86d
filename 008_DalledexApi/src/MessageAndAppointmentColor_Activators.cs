/*
 * Supplies three activators, each deriving from RemObjects.SDK.TypeActivator and tagged with
 * ActivatorAttribute, whose CreateInstance override builds a new instance of one type:
 * MessageInfo1, MessageRecipientInfo1 or AppointmentColor1. The classes share no state and need no
 * call order.
 */
namespace Dalledex.Api {
    
    
    /// <summary>
    /// <para>Auto-Generated activator class.</para>
    /// </summary>
    [RemObjects.SDK.ActivatorAttribute()]
    public class MessageInfo1_Activator : RemObjects.SDK.TypeActivator {
        
        /// <summary>
        /// NoInlining keeps the JIT from inlining this empty constructor into its callers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public MessageInfo1_Activator() {
        }
        
        /// <summary>
        /// The result comes back typed as object through the base-class override, so callers cast
        /// it to MessageInfo1; each call builds a separate instance.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            return new MessageInfo1();
        }
    }
    
    /// <summary>
    /// <para>Auto-Generated activator class.</para>
    /// </summary>
    [RemObjects.SDK.ActivatorAttribute()]
    public class MessageRecipientInfo1_Activator : RemObjects.SDK.TypeActivator {
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public MessageRecipientInfo1_Activator() {
        }
        
        /// <summary>
        /// Builds MessageRecipientInfo1 through its parameterless constructor, one new object per
        /// call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            return new MessageRecipientInfo1();
        }
    }
    
    /// <summary>
    /// <para>Auto-Generated activator class.</para>
    /// </summary>
    [RemObjects.SDK.ActivatorAttribute()]
    public class AppointmentColor1_Activator : RemObjects.SDK.TypeActivator {
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public AppointmentColor1_Activator() {
        }
        
        /// <summary>
        /// Builds AppointmentColor1 through its parameterless constructor, again one new object per
        /// call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            return new AppointmentColor1();
        }
    }
}
