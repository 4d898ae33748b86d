/*
 * Hands the RemObjects SDK new ResourceInfo1 objects through a TypeActivator subclass marked with
 * ActivatorAttribute.
 */
namespace Dalledex.Api {
    
    
    /// <summary>
    /// Activator Class for ResourceInfo1
    /// </summary>
    [RemObjects.SDK.ActivatorAttribute]
    public class ResourceInfo1_Activator : RemObjects.SDK.TypeActivator {
        
        /// <summary>
        /// NoInlining stops the JIT from inlining this empty constructor.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public ResourceInfo1_Activator() {
        }
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            // Each call yields a separate ResourceInfo1, never a reused one.
            return new ResourceInfo1();
        }
    }
}
