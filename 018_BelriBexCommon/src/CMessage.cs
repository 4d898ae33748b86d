using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
	/// <summary>
	/// This is the actual class that will be used for converting the message
	/// to and from a string for storage, or passing it's object value
	/// around.
	/// </summary>
	[ComVisible(false)]
	public class CMessage
	{
		public int ID;
		public string TriggerID;
		public string MessageDataID;
		public string Connection;
		public DateTime AptRepeatDate;
		public DateTime xferDate;
		public int xferCount;
		public eMessageDirection Direction;
		public byte Ignore;
		public eMessageStatus Status;
		public string ErrorMsg = null;
		public string CompressedMessageData;
		public string MessageData
		{
			get
			{
				return HL7Compression.Decompress(CompressedMessageData);
			}
			set
			{
				CompressedMessageData = HL7Compression.Compress(value);
			}
		}
		public int EvtCode;
		public DateTime EvtDate;	//ServiceEvent Table

		public CMessage()
		{
			AptRepeatDate = DateTime.MinValue;
			xferDate = DateTime.MinValue;
			EvtDate = DateTime.MinValue;	//ServiceEvent Table
			Status = eMessageStatus.Ready;
			xferCount = 0;
			Direction = eMessageDirection.Outbound;
			Ignore = 0;
			Connection = "";
			MessageData = "";
			CompressedMessageData = "";
			TriggerID = "";
		}
	}
}
