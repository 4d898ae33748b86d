// Stand-in for the RemObjects SDK for .NET: the client channels. IpTcpClientChannel sends a binary
// message to TargetUri's host and port over TCP (one connection per call) and reads the response back
// into the same message; a server error is thrown as ServerException.
using System;
using System.Net.Sockets;
using System.Threading;

namespace RemObjects.SDK.Client
{
	public abstract class ClientChannel : IClientChannel
	{
		public Uri TargetUri { get; set; }

		public abstract void Dispatch(IMessage aMessage);

		public IAsyncResult AsyncDispatch(IMessage aMessage, AsyncCallback aCallback, object aUserData)
		{
			var result = new ClientAsyncResult(aMessage, aUserData);
			ThreadPool.QueueUserWorkItem(_ =>
			{
				try { Dispatch(aMessage); }
				catch (Exception ex) { result.Error = ex; }
				result.Done.Set();
				aCallback?.Invoke(result);
			});
			return result;
		}

		sealed class ClientAsyncResult : IClientAsyncResult
		{
			readonly IMessage message;
			public ClientAsyncResult(IMessage aMessage, object aState) { message = aMessage; AsyncState = aState; }
			public readonly ManualResetEvent Done = new ManualResetEvent(false);
			public Exception Error;

			/// <summary>The response, once it has come; a failed dispatch is thrown here.</summary>
			public IMessage Message
			{
				get
				{
					Done.WaitOne();
					if (Error != null) throw Error;
					return message;
				}
			}
			public object AsyncState { get; }
			public WaitHandle AsyncWaitHandle => Done;
			public bool CompletedSynchronously => false;
			public bool IsCompleted => Done.WaitOne(0);
		}
	}

	public class IpTcpClientChannel : ClientChannel
	{
		public override void Dispatch(IMessage aMessage)
		{
			var message = (BinMessage)aMessage;
			using (var client = new TcpClient())
			{
				client.Connect(TargetUri.Host, TargetUri.Port);
				NetworkStream stream = client.GetStream();
				BinMessage.WriteFrame(stream, message.ToBytes());
				byte[] response = BinMessage.ReadFrame(stream);
				if (response == null)
					throw new SocketException((int)SocketError.ConnectionReset);
				message.LoadBytes(response);
			}
			message.RaiseIfException();
		}
	}
}
