/*
 * Supplies RemObjects SDK type activators for UserInfo1 and AddressInfo1. Each activator's
 * constructor calls EnsureEntryAssemblyLoaded, and its CreateInstance override returns a fresh
 * object.
 */
namespace Dalledex.Api;

#region [UserInfo1]

[global::RemObjects.SDK.Activator]
public class UserInfo1_Activator : global::RemObjects.SDK.TypeActivator {	
	[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
	public UserInfo1_Activator() {
		// Because this runs in the constructor, it always happens before CreateInstance can be
		// called on this activator.
		Dalledex.Api.CurrentServiceStartup.EnsureEntryAssemblyLoaded();
	}
	
	[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
	public override object CreateInstance() {
		// Each call builds a new instance, so callers never share one.
		return new Dalledex.Api.UserInfo1();
	}
}

#endregion
#region [AddressInfo1]

[global::RemObjects.SDK.Activator]
public class AddressInfo1_Activator : global::RemObjects.SDK.TypeActivator {	
	[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
	public AddressInfo1_Activator() {
		Dalledex.Api.CurrentServiceStartup.EnsureEntryAssemblyLoaded();
	}
	
	[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
	public override object CreateInstance() {
		// Mirrors UserInfo1_Activator, producing AddressInfo1 instead.
		return new Dalledex.Api.AddressInfo1();
	}
}

#endregion
