/*
 * Static factories that each build a new Practice_Proxy and return it as IPractice; the overloads
 * take a message plus client channel, a remote service, a Uri or a URL string.
 */
namespace Dalledex.Api {
	using System;
	using System.Runtime.CompilerServices;
	using RemObjects.SDK;
	
	public class CoPractice {
		
		/// <summary>
		/// NoInlining keeps each member as its own call frame rather than being inlined by the JIT.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IPractice Create(IMessage aMessage, IClientChannel aClientChannel) {
			return new Practice_Proxy(aMessage, aClientChannel);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IPractice Create(IRemoteService aRemoteService) {
			return new Practice_Proxy(aRemoteService);
		}
		
		// 创建IPractice远程对象实例
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IPractice Create(Uri aUri) {
			return new Practice_Proxy(aUri);
		}
		
		// 创建IPractice远程对象实例
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static IPractice Create(String aUrl) {
			return new Practice_Proxy(aUrl);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CoPractice() {
			// The constructor's only work is calling __Hydrator.__Init().
			__Hydrator.__Init();
		}
	}
}
