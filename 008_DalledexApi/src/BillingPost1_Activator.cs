/*
 * Gives the RemObjects SDK a factory, marked by its Activator attribute, that makes BillingPost1
 * objects.
 */
using System;
using System.Runtime.CompilerServices;
using RemObjects.SDK;

namespace Dalledex.Api {
	[RemObjects.SDK.Activator]
    public class BillingPost1_Activator : TypeActivator {
    	[MethodImpl(MethodImplOptions.NoInlining)]
    	public BillingPost1_Activator() {
    	    // Runs once per activator, before any CreateInstance call.
    	    RuntimeProtection.Bootstrap.Initialize();
    	}

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override System.Object CreateInstance() {
            return new BillingPost1();
        }
    }
}
