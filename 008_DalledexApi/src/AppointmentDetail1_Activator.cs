/*
 * Supplies AppointmentDetail1 objects to the RemObjects SDK through a TypeActivator subclass
 * marked with ActivatorAttribute.
 */
namespace Dalledex.Api {
    
    
    /// <summary>
    /// Activator Class for AppointmentDetail1
    /// </summary>
    [RemObjects.SDK.ActivatorAttribute]
    public class AppointmentDetail1_Activator : RemObjects.SDK.TypeActivator {
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public AppointmentDetail1_Activator() {
        }
        
        /// <summary>
        /// NoInlining stops the JIT from inlining this override into its callers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            // Every call builds a new object with the parameterless constructor, so no instance is
            // cached or shared.
            return new AppointmentDetail1();
        }
    }
}
