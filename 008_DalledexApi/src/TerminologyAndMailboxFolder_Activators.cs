/*
 * Defines two RemObjects SDK type activators, one each for TerminologyInfo1 and
 * MailboxFolderInfo1. Each carries ActivatorAttribute and overrides CreateInstance to build its
 * type with a parameterless constructor.
 */
namespace Dalledex.Api {
    #pragma warning disable 1591

    
    [RemObjects.SDK.ActivatorAttribute()]
    public class TerminologyInfo1_Activator : RemObjects.SDK.TypeActivator {
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public TerminologyInfo1_Activator() : 
                base() {
        }
        
        /// <summary>
        /// NoInlining stops the JIT from inlining this override into its callers.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            // The result is typed as object, so callers must cast it to TerminologyInfo1.
            return new TerminologyInfo1();
        }
    }
    
    [RemObjects.SDK.ActivatorAttribute()]
    public class MailboxFolderInfo1_Activator : RemObjects.SDK.TypeActivator {
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public MailboxFolderInfo1_Activator() : 
                base() {
        }
        
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override object CreateInstance() {
            // A fresh MailboxFolderInfo1 is returned on every call; no instance is cached or
            // shared.
            return new MailboxFolderInfo1();
        }
    }
    #pragma warning restore 1591
}
