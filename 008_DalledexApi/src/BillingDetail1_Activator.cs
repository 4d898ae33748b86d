/*
 * Gives the RemObjects SDK a TypeActivator, marked with ActivatorAttribute, that produces
 * BillingDetail1 objects.
 */
namespace Dalledex.Api {
    
    
    /// <summary>
    /// Activator Class for BillingDetail1
    /// </summary>
    [RemObjects.SDK.ActivatorAttribute]
    public class BillingDetail1_Activator : RemObjects.SDK.TypeActivator {
        
        /// <summary>
        /// NoInlining keeps the JIT from folding this constructor into callers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public BillingDetail1_Activator() {
        }
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            // Returns a new BillingDetail1 on each call; callers own the result.
            return new BillingDetail1();
        }
    }
}
