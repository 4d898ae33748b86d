/*
 * Holds a string ID together with compressed message data, defaulting to an empty string.
 */
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
	[ComVisible(false)]
	public class CMessageData
	{
		public string ID;
		public string CompressedMessageData;
		public CMessageData()
		{
			CompressedMessageData = "";
		}
	}
}
