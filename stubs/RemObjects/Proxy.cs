// Stand-in for the RemObjects SDK for .NET: the bases of the generated service proxies. A proxy holds a
// message and a client channel; one made from a URL ("tcp://host:port/bin") gets a binary message and a
// TCP client channel to that host and port.
using System;
using RemObjects.SDK.Client;

namespace RemObjects.SDK
{
	/// <summary>Base of the synchronous proxies: a call fills the message, dispatches it and reads the response.</summary>
	public abstract class Proxy : IROService
	{
		readonly IMessage message;
		readonly string overrideInterfaceName;

		protected Proxy(IMessage aMessage, IClientChannel aClientChannel) : this(aMessage, aClientChannel, null) { }

		protected Proxy(IMessage aMessage, IClientChannel aClientChannel, string aOverrideInterfaceName)
		{
			message = aMessage;
			__ClientChannel = aClientChannel;
			overrideInterfaceName = aOverrideInterfaceName;
		}

		protected Proxy(IRemoteService aRemoteService) : this(aRemoteService, null) { }

		protected Proxy(IRemoteService aRemoteService, string aOverrideInterfaceName)
			: this(aRemoteService.Message, aRemoteService.Channel, aOverrideInterfaceName ?? aRemoteService.ServiceName) { }

		protected Proxy(Uri aUri) : this(new BinMessage(), new IpTcpClientChannel { TargetUri = aUri }) { }

		protected Proxy(string aUrl) : this(new Uri(aUrl)) { }

		protected IClientChannel __ClientChannel { get; }

		/// <summary>The service name the server dispatches on.</summary>
		protected abstract string __GetInterfaceName();

		protected string __GetActiveInterfaceName()
		{
			return string.IsNullOrEmpty(overrideInterfaceName) ? __GetInterfaceName() : overrideInterfaceName;
		}

		protected IMessage __GetMessage() { return message; }
	}

	/// <summary>Base of the asynchronous proxies: Begin methods dispatch, End methods read the response.</summary>
	public abstract class AsyncProxy : Proxy, IROService_Async
	{
		protected AsyncProxy(IMessage aMessage, IClientChannel aClientChannel) : base(aMessage, aClientChannel) { }
		protected AsyncProxy(IMessage aMessage, IClientChannel aClientChannel, string aOverrideInterfaceName) : base(aMessage, aClientChannel, aOverrideInterfaceName) { }
		protected AsyncProxy(IRemoteService aRemoteService) : base(aRemoteService) { }
		protected AsyncProxy(IRemoteService aRemoteService, string aOverrideInterfaceName) : base(aRemoteService, aOverrideInterfaceName) { }
		protected AsyncProxy(Uri aUri) : base(aUri) { }
		protected AsyncProxy(string aUrl) : base(aUrl) { }
	}
}
