/*
 * Static factories that construct a new Schedule_Proxy and hand it back as ISchedule; which
 * overload runs depends only on whether the caller passes a message and channel, a remote service,
 * a Uri or a string URL.
 */
namespace Dalledex.Api {
	using System;
	using System.Runtime.CompilerServices;
	using RemObjects.SDK;
	
	public class CoSchedule {
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static ISchedule Create(IMessage aMessage, IClientChannel aClientChannel) {
			// A new proxy is returned on every call, so two calls never share one instance.
			return new Schedule_Proxy(aMessage, aClientChannel);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static ISchedule Create(IRemoteService aRemoteService) {
			return new Schedule_Proxy(aRemoteService);
		}
		
		// 创建ISchedule远程对象实例
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static ISchedule Create(Uri aUri) {
			return new Schedule_Proxy(aUri);
		}
		
		// 创建ISchedule远程对象实例
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static ISchedule Create(String aUrl) {
			return new Schedule_Proxy(aUrl);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CoSchedule() {
			// The constructor only calls __Hydrator.__Init().
			__Hydrator.__Init();
		}
	}
}
