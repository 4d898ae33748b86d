/*
 * Supplies RemObjects SDK activators, marked with the Activator attribute, that build new
 * ProblemInfo1 and ChartInfo1 objects; each activator calls the module initializer when it is
 * constructed.
 */
namespace Dalledex.Api
{
	using RemObjects.SDK;

	[Activator]
	public class ProblemInfo1_Activator : TypeActivator
	{
		
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public ProblemInfo1_Activator() : base() { 
			// The initializer runs before CreateInstance can be called on this activator.
			Startup.ModuleInitializer.Initialize();
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override object CreateInstance()
		{                     
			// Returns a fresh instance on every call; nothing is cached or shared.
			return new ProblemInfo1();
		}
	}
}


namespace Dalledex.Api
{
	using RemObjects.SDK;

	[Activator]
	public class ChartInfo1_Activator : TypeActivator
	{
		
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public ChartInfo1_Activator() : base() { 
			Startup.ModuleInitializer.Initialize();
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public override object CreateInstance()
		{                     
			// Same as the ProblemInfo1 activator, but for ChartInfo1.
			return new ChartInfo1();
		}
	}
}
