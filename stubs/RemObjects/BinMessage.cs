// Stand-in for the RemObjects SDK for .NET: the binary message. A message carries its library, interface
// and message names and an ordered list of named values; values are read back in the order written.
// On the wire each value is tagged with its kind, and a complex value carries its type name and its
// fields by name, so a reader fills the declared type (through its TypeActivator) by field name.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Linq;
using RemObjects.SDK.Types;

namespace RemObjects.SDK
{
	/// <summary>A complex value in its wire form: a type name and named fields.</summary>
	public sealed class ComplexValue
	{
		public ComplexValue(string typeName) { TypeName = typeName; }
		public string TypeName { get; }
		public List<KeyValuePair<string, object>> Fields { get; } = new List<KeyValuePair<string, object>>();

		public object this[string name]
		{
			get { return Fields.FirstOrDefault(f => f.Key == name).Value; }
			set { Fields.RemoveAll(f => f.Key == name); Fields.Add(new KeyValuePair<string, object>(name, value)); }
		}
	}

	public enum MessageKind : byte { Request, Response, Exception }

	public class BinMessage : IMessage
	{
		readonly List<KeyValuePair<string, object>> values = new List<KeyValuePair<string, object>>();
		int readPosition;

		public MessageKind Kind { get; private set; }
		public string LibraryName { get; private set; }
		public string InterfaceName { get; private set; }
		public string MessageName { get; private set; }
		/// <summary>The values in the order written, in wire form (the server reads a request's parameters by name).</summary>
		public IReadOnlyList<KeyValuePair<string, object>> Values => values;
		/// <summary>The server's error text, when Kind is Exception.</summary>
		public string ErrorMessage { get; private set; }

		public void InitializeRequestMessage(IClientChannel aChannel, string aLibraryName, string anInterfaceName, string aMessageName)
		{
			Start(MessageKind.Request, aLibraryName, anInterfaceName, aMessageName);
		}

		/// <summary>Server side: starts the response to aRequest.</summary>
		public void InitializeResponseMessage(BinMessage aRequest)
		{
			Start(MessageKind.Response, aRequest.LibraryName, aRequest.InterfaceName, aRequest.MessageName + "Response");
		}

		/// <summary>Server side: answers aRequest with an error.</summary>
		public void InitializeExceptionMessage(BinMessage aRequest, string anError)
		{
			Start(MessageKind.Exception, aRequest.LibraryName, aRequest.InterfaceName, aRequest.MessageName);
			ErrorMessage = anError;
		}

		void Start(MessageKind kind, string library, string iface, string message)
		{
			Clear();
			Kind = kind; LibraryName = library; InterfaceName = iface; MessageName = message; ErrorMessage = null;
		}

		public void WriteAnsiString(string aName, string aValue) { Write(aName, aValue, typeof(string), StreamingFormat.Standard); }
		public void WriteInt32(string aName, int aValue) { Write(aName, aValue, typeof(int), StreamingFormat.Standard); }
		public void WriteInt64(string aName, long aValue) { Write(aName, aValue, typeof(long), StreamingFormat.Standard); }

		public void Write(string aName, object aValue, Type aType, StreamingFormat aFormat)
		{
			values.Add(new KeyValuePair<string, object>(aName, ToWire(aValue)));
		}

		public void FinalizeMessage() { }

		/// <summary>The next value, as aType (typeof(object) gives the wire form).</summary>
		public object Read(string aName, Type aType, StreamingFormat aFormat)
		{
			if (readPosition >= values.Count)
				throw new InvalidOperationException("The message holds no further value to read as " + aName);
			return FromWire(values[readPosition++].Value, aType);
		}

		public string ReadAnsiString(string aName) { return (string)Read(aName, typeof(string), StreamingFormat.Standard); }

		public void Clear() { values.Clear(); readPosition = 0; }

		// ---- wire form of values ----

		static object ToWire(object value)
		{
			switch (value)
			{
				case null: return null;
				case string _: case int _: case long _: case bool _: case double _: case decimal _: case DateTime _:
				case ComplexValue _: case XElement _: return value;
				case Enum e: return Convert.ToInt32(e, CultureInfo.InvariantCulture);
				case XmlNode node: return XElement.Parse(node.OuterXml);
				case IEnumerable list: return list.Cast<object>().Select(ToWire).ToArray();
			}
			if (value.GetType().IsPrimitive)
				return Convert.ToInt64(value, CultureInfo.InvariantCulture);
			var complex = new ComplexValue(value.GetType().Name);
			foreach (PropertyInfo p in value.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.CanRead && p.GetIndexParameters().Length == 0))
				complex.Fields.Add(new KeyValuePair<string, object>(p.Name, ToWire(p.GetValue(value, null))));
			return complex;
		}

		/// <summary>Converts a value in wire form to aType.</summary>
		public static object FromWire(object value, Type aType)
		{
			if (aType == typeof(object))
				return value;
			if (value == null)
				return aType.IsValueType ? System.Activator.CreateInstance(aType) : null;
			if (aType.IsArray)
			{
				object[] items = (object[])value;
				Array array = Array.CreateInstance(aType.GetElementType(), items.Length);
				for (int i = 0; i < items.Length; i++)
					array.SetValue(FromWire(items[i], aType.GetElementType()), i);
				return array;
			}
			if (aType.IsEnum)
				return value is string name ? Enum.Parse(aType, name, true) : Enum.ToObject(aType, Convert.ToInt32(value, CultureInfo.InvariantCulture));
			if (typeof(XmlNode).IsAssignableFrom(aType))
			{
				var document = new XmlDocument();
				document.LoadXml(value.ToString());
				return document.DocumentElement;
			}
			if (value is ComplexValue complex)
			{
				object instance = TypeActivator.CreateInstanceOf(aType);
				foreach (KeyValuePair<string, object> field in complex.Fields)
				{
					PropertyInfo p = aType.GetProperty(field.Key, BindingFlags.Public | BindingFlags.Instance);
					if (p != null && p.CanWrite)
						p.SetValue(instance, FromWire(field.Value, p.PropertyType), null);
				}
				return instance;
			}
			if (aType == typeof(string) && value is DateTime date)
				return date.ToString("s", CultureInfo.InvariantCulture);
			return Convert.ChangeType(value, aType, CultureInfo.InvariantCulture);
		}

		// ---- bytes ----

		enum Tag : byte { Null, String, Int32, Int64, Boolean, Double, Decimal, DateTime, Xml, Array, Complex }

		public byte[] ToBytes()
		{
			var stream = new MemoryStream();
			using (var w = new BinaryWriter(stream, Encoding.UTF8))
			{
				w.Write((byte)Kind);
				w.Write(LibraryName ?? ""); w.Write(InterfaceName ?? ""); w.Write(MessageName ?? ""); w.Write(ErrorMessage ?? "");
				w.Write(values.Count);
				foreach (KeyValuePair<string, object> v in values)
				{
					w.Write(v.Key ?? "");
					WriteValue(w, v.Value);
				}
			}
			return stream.ToArray();
		}

		/// <summary>Replaces this message's contents with the message in bytes.</summary>
		public void LoadBytes(byte[] bytes)
		{
			using (var r = new BinaryReader(new MemoryStream(bytes), Encoding.UTF8))
			{
				Start((MessageKind)r.ReadByte(), r.ReadString(), r.ReadString(), r.ReadString());
				string error = r.ReadString();
				ErrorMessage = error.Length == 0 ? null : error;
				int count = r.ReadInt32();
				for (int i = 0; i < count; i++)
					values.Add(new KeyValuePair<string, object>(r.ReadString(), ReadValue(r)));
			}
		}

		/// <summary>Throws the server's error when this message is one.</summary>
		public void RaiseIfException()
		{
			if (Kind == MessageKind.Exception)
				throw new ServerException(ErrorMessage);
		}

		static void WriteValue(BinaryWriter w, object value)
		{
			switch (value)
			{
				case null: w.Write((byte)Tag.Null); break;
				case string s: w.Write((byte)Tag.String); w.Write(s); break;
				case int i: w.Write((byte)Tag.Int32); w.Write(i); break;
				case long l: w.Write((byte)Tag.Int64); w.Write(l); break;
				case bool b: w.Write((byte)Tag.Boolean); w.Write(b); break;
				case double d: w.Write((byte)Tag.Double); w.Write(d); break;
				case decimal m: w.Write((byte)Tag.Decimal); w.Write(m); break;
				case DateTime t: w.Write((byte)Tag.DateTime); w.Write(t.Ticks); break;
				case XElement x: w.Write((byte)Tag.Xml); w.Write(x.ToString(SaveOptions.DisableFormatting)); break;
				case object[] items:
					w.Write((byte)Tag.Array); w.Write(items.Length);
					foreach (object item in items) WriteValue(w, item);
					break;
				case ComplexValue c:
					w.Write((byte)Tag.Complex); w.Write(c.TypeName); w.Write(c.Fields.Count);
					foreach (KeyValuePair<string, object> f in c.Fields) { w.Write(f.Key); WriteValue(w, f.Value); }
					break;
				default: throw new NotSupportedException("A message cannot carry a " + value.GetType());
			}
		}

		static object ReadValue(BinaryReader r)
		{
			switch ((Tag)r.ReadByte())
			{
				case Tag.Null: return null;
				case Tag.String: return r.ReadString();
				case Tag.Int32: return r.ReadInt32();
				case Tag.Int64: return r.ReadInt64();
				case Tag.Boolean: return r.ReadBoolean();
				case Tag.Double: return r.ReadDouble();
				case Tag.Decimal: return r.ReadDecimal();
				case Tag.DateTime: return new DateTime(r.ReadInt64());
				case Tag.Xml: return XElement.Parse(r.ReadString());
				case Tag.Array:
					object[] items = new object[r.ReadInt32()];
					for (int i = 0; i < items.Length; i++) items[i] = ReadValue(r);
					return items;
				case Tag.Complex:
					var c = new ComplexValue(r.ReadString());
					int count = r.ReadInt32();
					for (int i = 0; i < count; i++) c.Fields.Add(new KeyValuePair<string, object>(r.ReadString(), ReadValue(r)));
					return c;
				default: throw new InvalidDataException("Unknown value tag in a binary message");
			}
		}

		// ---- framing on a stream: a 4-byte length, then the message ----

		public static void WriteFrame(Stream stream, byte[] message)
		{
			stream.Write(BitConverter.GetBytes(message.Length), 0, 4);
			stream.Write(message, 0, message.Length);
			stream.Flush();
		}

		/// <summary>The next framed message, or null at the end of the stream.</summary>
		public static byte[] ReadFrame(Stream stream)
		{
			byte[] length = ReadExactly(stream, 4);
			return length == null ? null : ReadExactly(stream, BitConverter.ToInt32(length, 0));
		}

		static byte[] ReadExactly(Stream stream, int count)
		{
			byte[] buffer = new byte[count];
			for (int done = 0; done < count;)
			{
				int n = stream.Read(buffer, done, count - done);
				if (n == 0)
				{
					if (done == 0) return null;
					throw new EndOfStreamException("The connection closed inside a message");
				}
				done += n;
			}
			return buffer;
		}
	}
}
