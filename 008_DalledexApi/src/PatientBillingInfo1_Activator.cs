/*
 * Gives the RemObjects SDK a factory, marked by its Activator attribute, that makes
 * PatientBillingInfo1 objects.
 */
using System;
using System.Runtime.CompilerServices;
using RemObjects.SDK;

namespace Dalledex.Api {
	[RemObjects.SDK.Activator]
    public class PatientBillingInfo1_Activator : TypeActivator {
    	[MethodImpl(MethodImplOptions.NoInlining)]
    	public PatientBillingInfo1_Activator() {
    	    RuntimeProtection.Bootstrap.Initialize();
    	}

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override System.Object CreateInstance() {
            // Each call builds a new, uncached object.
            return new PatientBillingInfo1();
        }
    }
}
