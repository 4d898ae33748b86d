/*
 * Client-side asynchronous proxy for the remote "Provider" interface, built on the RemObjects SDK
 * Begin/End pattern. Each Begin method takes a message from the base proxy, tags it with the
 * service "Dalledex", the active interface name and an operation name, writes the apiKey and one
 * typed argument, and hands it to the client channel, which returns an IAsyncResult at once. The
 * matching End method pulls the response message back out of that IAsyncResult, reads the unnamed
 * return value in the standard streaming format, and clears the message. A caller must pass each
 * End method the IAsyncResult returned by its own Begin call.
 */
using System;
using RemObjects.SDK;
using RemObjects.SDK.Types;

namespace Dalledex.Api
{
	#region Async Service Proxy
	
	/// <summary>
	/// All constructors only forward to AsyncProxy, which owns the message and client channel that
	/// every request below uses.
	/// </summary>
	public class Provider_AsyncProxy : AsyncProxy, IProvider_Async
{
		#region Constructors
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Provider_AsyncProxy(IMessage aMessage, IClientChannel aClientChannel)
		: 
			base(aMessage, aClientChannel)
		{
		}

		/// <summary>
		/// The override name reaches the base class; requests are labelled through
		/// __GetActiveInterfaceName rather than the fixed name returned by __GetInterfaceName.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Provider_AsyncProxy(IMessage aMessage, IClientChannel aClientChannel, string aOverrideInterfaceName)
		: 
			base(aMessage, aClientChannel, aOverrideInterfaceName)
		{
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Provider_AsyncProxy(IRemoteService aRemoteService)
		: 
			base(aRemoteService)
		{
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Provider_AsyncProxy(IRemoteService aRemoteService, string aOverrideInterfaceName)
		: 
			base(aRemoteService, aOverrideInterfaceName)
		{
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Provider_AsyncProxy(Uri aUri)
		: 
			base(aUri)
		{
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Provider_AsyncProxy(String aUrl)
		: 
			base(aUrl)
		{
		}
			
		#endregion
		#region Methods

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		protected override String __GetInterfaceName()
		{
			// The default interface name, used when no override name was given to a constructor.
			return "Provider";
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual System.IAsyncResult BeginGetMailboxFoldersInfo(String apiKey, Int32 providerId, AsyncCallback __Callback, object __UserData)
		{
			IMessage __request = __GetMessage();
			// The message must be initialized before any parameter is written, and finalized
			// before it is dispatched.
			__request.InitializeRequestMessage(__ClientChannel, "Dalledex", __GetActiveInterfaceName(), "GetMailboxFoldersInfo");

			// write parameters 
			__request.WriteAnsiString("apiKey", apiKey);
			// providerId goes over the wire as a 32-bit integer.
			__request.WriteInt32("providerId", providerId);
			__request.FinalizeMessage();

			
			// The callback and user data go to the channel unchanged; the caller gets the async
			// handle back and passes it to EndGetMailboxFoldersInfo later.
			return __ClientChannel.AsyncDispatch(__request, __Callback, __UserData);
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual MailboxFolderInfo1[] EndGetMailboxFoldersInfo(System.IAsyncResult __AsyncResult)
		{
			// The cast throws InvalidCastException if the handle is not an IClientAsyncResult, for
			// example one that did not come from AsyncDispatch.
			IMessage __response = ((IClientAsyncResult)__AsyncResult).Message;

			// read return value
			var __result = (MailboxFolderInfo1[])__response.Read("", typeof(MailboxFolderInfo1[]), RemObjects.SDK.StreamingFormat.Standard);

			// Clear runs only after the array has been read, so the returned value no longer
			// depends on the response message.
			__response.Clear();

			return __result;
							
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual System.IAsyncResult BeginGetMailboxItems(String apiKey, MailboxFolderTypeEnum folderType, AsyncCallback __Callback, object __UserData)
		{
			IMessage __request = __GetMessage();
			__request.InitializeRequestMessage(__ClientChannel, "Dalledex", __GetActiveInterfaceName(), "GetMailboxItems");

			// write parameters 
			__request.WriteAnsiString("apiKey", apiKey);
			// The enum has no dedicated writer, so it goes through the generic Write with its type
			// and the standard format.
			__request.Write("folderType", folderType, typeof(MailboxFolderTypeEnum), RemObjects.SDK.StreamingFormat.Standard);
			__request.FinalizeMessage();

			
			return __ClientChannel.AsyncDispatch(__request, __Callback, __UserData);
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual FolderItemInfo1[] EndGetMailboxItems(System.IAsyncResult __AsyncResult)
		{
			IMessage __response = ((IClientAsyncResult)__AsyncResult).Message;

			// read return value
			var __result = (FolderItemInfo1[])__response.Read("", typeof(FolderItemInfo1[]), RemObjects.SDK.StreamingFormat.Standard);

			// As in the other End methods, the response is cleared after its value is read.
			__response.Clear();

			return __result;
							
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual System.IAsyncResult BeginGetMessage(String apiKey, Int64 messageId, AsyncCallback __Callback, object __UserData)
		{
			IMessage __request = __GetMessage();
			__request.InitializeRequestMessage(__ClientChannel, "Dalledex", __GetActiveInterfaceName(), "GetMessage");

			// write parameters 
			__request.WriteAnsiString("apiKey", apiKey);
			// Unlike providerId, messageId is written as a 64-bit integer.
			__request.WriteInt64("messageId", messageId);
			__request.FinalizeMessage();

			
			return __ClientChannel.AsyncDispatch(__request, __Callback, __UserData);
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual MessageInfo1 EndGetMessage(System.IAsyncResult __AsyncResult)
		{
			// Same response path as the other End methods, here reading a single MessageInfo1
			// rather than an array.
			IMessage __response = ((IClientAsyncResult)__AsyncResult).Message;

			// read return value
			var __result = (MessageInfo1)__response.Read("", typeof(MessageInfo1), RemObjects.SDK.StreamingFormat.Standard);

			__response.Clear();

			return __result;
							
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual System.IAsyncResult BeginSendMessage(String apiKey, MessageInfo1 message, AsyncCallback __Callback, object __UserData)
		{
			IMessage __request = __GetMessage();
			__request.InitializeRequestMessage(__ClientChannel, "Dalledex", __GetActiveInterfaceName(), "SendMessage");

			// write parameters 
			__request.WriteAnsiString("apiKey", apiKey);
			// The whole MessageInfo1 object is serialized into the request in the standard format.
			__request.Write("message", message, typeof(MessageInfo1), RemObjects.SDK.StreamingFormat.Standard);
			__request.FinalizeMessage();

			
			return __ClientChannel.AsyncDispatch(__request, __Callback, __UserData);
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public virtual void EndSendMessage(System.IAsyncResult __AsyncResult)
		{
			// SendMessage has no return value, so nothing is read from the response; it is cast
			// out of the async result only so it can be cleared.
			IMessage __response = ((IClientAsyncResult)__AsyncResult).Message;

			__response.Clear();

		}
		
		#endregion
}
	#endregion
	


}
