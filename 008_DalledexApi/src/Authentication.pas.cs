/*
 * Static factories that each build a new Authentication_Proxy and return it typed as
 * IAuthentication, so callers depend only on the interface; the four overloads differ only in how
 * the endpoint is given.
 */
namespace Dalledex.Api {
	using System;
	using System.Runtime.CompilerServices;
	using RemObjects.SDK;
	
	public class CoAuthentication {
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IAuthentication Create(IMessage aMessage, IClientChannel aClientChannel) {
			// Every call allocates a fresh proxy; nothing is cached or shared between calls.
			return new Authentication_Proxy(aMessage, aClientChannel);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IAuthentication Create(IRemoteService aRemoteService) {
			return new Authentication_Proxy(aRemoteService);
		}
		
		// 创建IAuthentication远程对象实例
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IAuthentication Create(Uri aUri) {
			return new Authentication_Proxy(aUri);
		}
		
		// 创建IAuthentication远程对象实例
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IAuthentication Create(String aUrl) {
			return new Authentication_Proxy(aUrl);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CoAuthentication() {
			// Constructing an instance only calls __Hydrator.__Init(); the static Create methods
			// need no instance.
			__Hydrator.__Init();
		}
	}
}
