/*
 * Supplies three RemObjects SDK TypeActivator subclasses, whose CreateInstance overrides return a
 * default-constructed VitalSignInfo1, PatientNoteInfo1 or ProcedureInfo1; the activators share no
 * state and need no call order.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Dalledex.Api
{
	/// <summary>
	/// The ActivatorAttribute tags this class as an activator for the RemObjects SDK.
	/// </summary>
	[RemObjects.SDK.ActivatorAttribute]
	public class VitalSignInfo1_Activator : RemObjects.SDK.TypeActivator
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		public  VitalSignInfo1_Activator(): base()
		{
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override System.Object CreateInstance()
		{
			// Each call builds a new object through the parameterless constructor; no instance is
			// cached or reused.
			return new VitalSignInfo1();
		}
	}
	
	[RemObjects.SDK.ActivatorAttribute]
	public class PatientNoteInfo1_Activator : RemObjects.SDK.TypeActivator
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		public  PatientNoteInfo1_Activator(): base()
		{
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override System.Object CreateInstance()
		{
			return new PatientNoteInfo1();
		}
	}
	
	[RemObjects.SDK.ActivatorAttribute]
	public class ProcedureInfo1_Activator : RemObjects.SDK.TypeActivator
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		public  ProcedureInfo1_Activator(): base()
		{
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public override System.Object CreateInstance()
		{
			return new ProcedureInfo1();
		}
	}
}
