/*
 * Gives the RemObjects SDK a factory, marked by its Activator attribute, that makes PatientDetail1
 * objects.
 */
using System;
using System.Runtime.CompilerServices;
using RemObjects.SDK;

namespace Dalledex.Api {
	[RemObjects.SDK.Activator]
    public class PatientDetail1_Activator : TypeActivator {
    	[MethodImpl(MethodImplOptions.NoInlining)]
    	public PatientDetail1_Activator() {
    	    // Runs once per activator, before any CreateInstance call.
    	    RuntimeProtection.Bootstrap.Initialize();
    	}

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override System.Object CreateInstance() {
            return new PatientDetail1();
        }
    }
}
