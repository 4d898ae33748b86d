// Stand-in for the RemObjects SDK for .NET: the attributes, service and event-sink interfaces, the message
// and channel contracts and the type activators that 008 Dalledex.Api names.
using System;
using System.Collections.Generic;
using System.Linq;

namespace RemObjects.SDK
{
	/// <summary>Marks an enum or type that travels in messages.</summary>
	[AttributeUsage(AttributeTargets.Enum | AttributeTargets.Class)]
	public sealed class RemotableAttribute : Attribute { }

	/// <summary>Marks a TypeActivator that builds the complex type named like it, less "_Activator".</summary>
	[AttributeUsage(AttributeTargets.Class)]
	public sealed class ActivatorAttribute : Attribute { }

	/// <summary>Names an event sink and the class that dispatches its events.</summary>
	[AttributeUsage(AttributeTargets.Interface)]
	public sealed class EventSinkAttribute : Attribute
	{
		public string Name { get; set; }
		public Type InvokerClass { get; set; }
	}

	public interface IROService { }
	public interface IROService_Async { }
	public interface IROEventSink { }

	/// <summary>The receivers an event sink invoker calls, in order.</summary>
	public interface IROEventSinkHandlers
	{
		int Count { get; }
		object this[int index] { get; }
	}

	/// <summary>Base of the generated classes that hand an incoming event to its receivers.</summary>
	public abstract class EventSinkInvoker { }

	/// <summary>How a complex value is streamed; the binary message treats both the same.</summary>
	public enum StreamingFormat { Unknown, Standard }

	/// <summary>One request or response: its target names and its values, written and read in order.</summary>
	public interface IMessage
	{
		void InitializeRequestMessage(IClientChannel aChannel, string aLibraryName, string anInterfaceName, string aMessageName);
		void WriteAnsiString(string aName, string aValue);
		void WriteInt32(string aName, int aValue);
		void WriteInt64(string aName, long aValue);
		void Write(string aName, object aValue, Type aType, StreamingFormat aFormat);
		void FinalizeMessage();
		object Read(string aName, Type aType, StreamingFormat aFormat);
		string ReadAnsiString(string aName);
		void Clear();
	}

	/// <summary>Sends a request message and puts the server's response into the same message.</summary>
	public interface IClientChannel
	{
		void Dispatch(IMessage aMessage);
		IAsyncResult AsyncDispatch(IMessage aMessage, AsyncCallback aCallback, object aUserData);
	}

	/// <summary>An asynchronous dispatch; Message waits for the response.</summary>
	public interface IClientAsyncResult : IAsyncResult
	{
		IMessage Message { get; }
	}

	/// <summary>A message and channel pair with the service name to address.</summary>
	public interface IRemoteService
	{
		IMessage Message { get; }
		IClientChannel Channel { get; }
		string ServiceName { get; }
	}

	/// <summary>
	/// Builds an empty instance of one complex type while a message is read. The activator of type X is the
	/// [Activator] class X_Activator beside it; one may also be registered for an interface type.
	/// </summary>
	public abstract class TypeActivator
	{
		static readonly Dictionary<Type, TypeActivator> registered = new Dictionary<Type, TypeActivator>();
		static readonly Dictionary<Guid, TypeActivator> registeredByGuid = new Dictionary<Guid, TypeActivator>();

		public abstract object CreateInstance();

		public static void RegisterActivator(TypeActivator anActivator, Type aType, Guid aGuid)
		{
			lock (registered)
			{
				registered[aType] = anActivator;
				registeredByGuid[aGuid] = anActivator;
			}
		}

		/// <summary>A new instance of aType, through its activator when it has one.</summary>
		public static object CreateInstanceOf(Type aType)
		{
			lock (registered)
				if (registered.TryGetValue(aType, out TypeActivator known))
					return known.CreateInstance();
			Type activatorType = aType.Assembly.GetType(aType.FullName + "_Activator", false);
			if (activatorType != null && typeof(TypeActivator).IsAssignableFrom(activatorType)
				&& activatorType.GetCustomAttributes(typeof(ActivatorAttribute), false).Any())
				return ((TypeActivator)System.Activator.CreateInstance(activatorType)).CreateInstance();
			return System.Activator.CreateInstance(aType);
		}
	}
}

namespace RemObjects.SDK.Types
{
	/// <summary>An error the server answered instead of a result.</summary>
	public class ServerException : Exception
	{
		public ServerException(string message) : base(message) { }
	}
}

namespace RemObjects.SDK.Optimized
{
	/// <summary>Named only by a using alias in three of 008's activators.</summary>
	public static class Remoting { }
}
