/*
 * Exchanges short requests and replies with other processes on the same desktop by broadcasting a
 * registered window message whose LParam carries a global atom. SendAtomMessage encodes a
 * message-type hex character and a three-digit message ordinal into an atom, broadcasts it with
 * the owner's window handle as WParam, then deletes the atom. ProcessReceivedBroadcast takes each
 * WinForms Message, reads the atom text, ticks the ordinal off the required list and stores any
 * payload in the public connection fields. Callers register expected replies with
 * AddRequiredMessage and poll AllRequiredMessagesReceived until every one has arrived.
 */
using System;
using System.Text;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using BelriBex.Shared.DataAccess;

namespace BelriBex.Common.Interprocess
{
	#region AtomCommunication
	[ComVisible(false)]
	public class AtomCommunication
	{
		#region API's

		/// <summary>
		/// Used with HWND_BROADCAST; the call does not return until the receiving windows have
		/// handled the message.
		/// </summary>
		[DllImport("user32.dll", SetLastError = true)]
		static extern IntPtr SendMessage(IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam);

		[DllImport("user32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		private static extern uint RegisterWindowMessage(string lpString);

		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		private static extern ushort GlobalAddAtom(string lpString);

		[DllImport("kernel32.dll", SetLastError = true, ExactSpelling = true)]
		private static extern ushort GlobalDeleteAtom(ushort nAtom);

		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		private static extern uint GlobalGetAtomName(ushort nAtom, [Out] StringBuilder lpBuffer, int nSize);
		#endregion API's

		/// <summary>
		/// Passed to RegisterWindowMessage, so only processes that register this exact string get
		/// the same message ID and see each other's broadcasts.
		/// </summary>
		private string AtomMessageID = "RHIPCAtomID-[{E6B82096-A8AD-4CBC-8679-70EEE982E566}]";
		/// <summary>
		/// Sent as WParam, which lets receivers skip their own broadcasts and record who replied.
		/// </summary>
		private IntPtr m_hWnd;
		private uint MessageID;
		/// <summary>
		/// The HWND_BROADCAST value, which makes SendMessage deliver to every top-level window.
		/// </summary>
		private IntPtr HWND_BROADCAST = new IntPtr(0xffff);

		/// <summary>
		/// Pending eAtomMessage replies. Each matching broadcast removes one entry.
		/// </summary>
		private ArrayList RequiredMessages = new ArrayList();

		/// <summary>
		/// Becomes the first character of every atom, through GetMessageTypeChar.
		/// </summary>
		[ComVisible(false)]
		public enum eMessageType
		{
			mtPing = 0,
			mtBroadcast = 1,
			mtGroupBroadcast = 2,
			mtSingleAppID = 3,
			mtSetGroupBroadcast = 4,
			mtClearGroupBroadcast = 5,
			mtSetSingleAppID = 6,
			mtClearSingleAppID = 7,
			mt8 = 8,
			mt9 = 9,
			mta = 10,
			mtb = 11,
			mtc = 12,
			mtd = 13,
			mte = 14,
			mtOther = 15,
			mtInvalidMessageType = 16
		}

		/// <summary>
		/// Carried as three decimal digits after the type character. Up to
		/// amCanWelnenixShutdownQuery, and again for the ADS server pairs, each query's response
		/// has the next ordinal.
		/// </summary>
		[ComVisible(false)]
		public enum eAtomMessage
		{
			amNoMessage = 0,
			amClearRHIPCMonitor = 1,
			amGenericMessage = 2,
			amCoreProductAvailableQuery = 3,
			amCoreProductAvailableQueryResponse = 4,
			amApplicationIDQuery = 5,
			amApplicationIDQueryResponse = 6,
			amDatabaseTypeQuery = 7,
			amDatabaseTypeQueryResponse = 8,
			amADOSharedFullConnectionStrQuery = 9,
			amADOSharedFullConnectionStrQueryResponse = 10,
			amADOPracticeFullConnectionStrQuery = 11,
			amADOPracticeFullConnectionStrQueryResponse = 12,
			amADOSharedDatasourceQuery = 13,
			amADOSharedDatasourceQueryResponse = 14,
			amADOSharedInitialCatalogQuery = 15,
			amADOSharedInitialCatalogQueryResponse = 16,
			amADOPracticeDatasourceQuery = 17,
			amADOPracticeDatasourceQueryResponse = 18,
			amADOPracticeInitialCatalogQuery = 19,
			amADOPracticeInitialCatalogQueryResponse = 20,
			amSharedTableOwnerQuery = 21,
			amSharedTableOwnerQueryResponse = 22,
			amPracticeTableOwnerQuery = 23,
			amPracticeTableOwnerQueryResponse = 24,
			amSharedDatabaseUserIDQuery = 25,
			amSharedDatabaseUserIDQueryResponse = 26,
			amSharedDatabasePasswordQuery = 27,
			amSharedDatabasePasswordQueryResponse = 28,
			amPracticeNameQuery = 29,
			amPracticeNameQueryResponse = 30,
			amPracticePublicUserIDQuery = 31,
			amPracticePublicUserIDQueryResponse = 32,
			amPracticePublicUserPasswordQuery = 33,
			amPracticePublicUserPasswordQueryResponse = 34,
			amPracticeUserCodeQuery = 35,
			amPracticeUserCodeQueryResponse = 36,
			amPracticeUserIDQuery = 37,
			amPracticeUserIDQueryResponse = 38,
			amPracticeUserPasswordQuery = 39,
			amPracticeUserPasswordQueryResponse = 40,
			amRegistrationNameQuery = 41,
			amRegistrationNameQueryResponse = 42,
			amAdvancedReportingAdministratorQuery = 43,
			amAdvancedReportingAdministratorQueryResponse = 44,
			amAdvancedReportingAdministratorUserIDQuery = 45,
			amAdvancedReportingAdministratorUserIDQueryResponse = 46,
			amAdvancedReportingAdministratorPasswordQuery = 47,
			amAdvancedReportingAdministratorPasswordQueryResponse = 48,
			amCanWelnenixShutdownQuery = 49,
			amCanWelnenixShutdownQueryResponse = 50,
			amOkIfNoPracticeConnectionInfoQuery = 51,
			amOkIfNoPracticeConnectionInfoQueryResponse = 52,
			amQuaderoControl = 53,
			amOfficeHoursControl = 54,
			amSharedADSServerConnectionTypeQuery = 55,
			amSharedADSServerConnectionTypeResponse = 56,
			amPracticeADSServerConnectionTypeQuery = 57,
			amPracticeADSServerConnectionTypeResponse = 58
		}

		/// <summary>
		/// Filled in by ProcessReceivedBroadcast from reply payloads. Each field keeps its initial
		/// value until its reply arrives.
		/// </summary>
		public DatabaseProvider DatabaseType = DatabaseProvider.None;
		public string SharedDataSource;
		public string SharedInitialCatalog = "";
		public string SharedDatabaseUserID;
		public string SharedDatabasePassword;
		public string PracticeDataSource;
		public string PracticeInitialCatalog;
		public string PracticeUserID;
		public string PracticeUserPassword;
		public string LoggedInUserName;
		public string PracticeName;
		/// <summary>
		/// Zero accepts broadcasts from any sender. Once an amApplicationIDQueryResponse sets it to
		/// the replier's handle, broadcasts from other windows are ignored.
		/// </summary>
		public int LaunchingApplicationID = 0;


		public AtomCommunication(IntPtr hWnd)
		{
			m_hWnd = hWnd;
			// RegisterWindowMessage returns the same ID in every process for the same string, so
			// all instances agree on MessageID.
			this.MessageID = RegisterWindowMessage(this.AtomMessageID);
		}

		/// <summary>
		/// Duplicates are kept, so a message added twice needs two replies before the list empties.
		/// </summary>
		public void AddRequiredMessage(eAtomMessage msg)
		{
			RequiredMessages.Add(msg);
		}

		private void RemoveRequiredMessage(eAtomMessage msg)
		{
			// ArrayList.Remove takes out only the first matching entry.
			if (RequiredMessages.Contains(msg))
				RequiredMessages.Remove(msg);
		}

		/// <summary>
		/// Also true when nothing was ever added.
		/// </summary>
		public bool AllRequiredMessagesReceived()
		{
			if (RequiredMessages.Count == 0)
				return true;
			else
				return false;
		}

		/// <summary>
		/// Takes the hexadecimal form of the value and keeps its first character: mtBroadcast (1)
		/// gives '1' and mte (14) gives 'E'.
		/// </summary>
		private char GetMessageTypeChar(eMessageType mType)
		{
			int y = (int)mType;
			string s = y.ToString("X");

			return (s[0]);
		}

		/// <summary>
		/// int.Parse throws on non-digit text, which the catch in ProcessReceivedBroadcast handles.
		/// Numbers outside the enum still cast without error.
		/// </summary>
		private eAtomMessage GetAtomMessageFromOrdinalString(string ordinal)
		{
			int x = int.Parse(ordinal);

			return (eAtomMessage)x;
		}

		private string GetAtomMessageOrdinalString(eAtomMessage AtomMessage)
		{
			int y = (int)AtomMessage;
			// Pads to three digits, so amDatabaseTypeQuery (7) becomes "007" and fills the fixed
			// slot after the type character.
			string s = y.ToString("D3");	// decimal format in three characters

			return (s);
		}

		/// <summary>
		/// Every window message can be passed in; anything other than this instance's registered
		/// message returns at once.
		/// </summary>
		public void ProcessReceivedBroadcast(ref Message m)
		{
			try
			{
				IntPtr hWnd = this.m_hWnd;

				if (m.Msg == MessageID)
				{
					// Skips broadcasts this instance sent itself, which it recognizes by a WParam
					// equal to its own handle.
					if (m.WParam == hWnd)
					{
						return;
					}

					if (LaunchingApplicationID != 0)
					{
						if (m.WParam.ToInt32() != LaunchingApplicationID)
						{
							return;
						}
					}

					// GlobalGetAtomName returns the number of characters copied, or 0 on failure,
					// so the length check below also rejects failed lookups.
					StringBuilder sb = new StringBuilder(254);
					ushort atom = (ushort)m.LParam.ToInt32();
					int x = (int)GlobalGetAtomName(atom, sb, 254);

					// Needs a type character, three ordinal digits and at least one data
					// character. "10082", for example, has length 5.
					if (x < 5) return;

					string RequestedMessage = sb.ToString();

					// Only broadcast-type atoms are acted on; other type characters are ignored.
					if (RequestedMessage[0] == GetMessageTypeChar(eMessageType.mtBroadcast))
					{
						// The payload is everything after the ordinal: "10082" gives ordinal "008"
						// and data "2".
						string data = RequestedMessage.Substring(4, x - 4);

						string ordinal = RequestedMessage.Substring(1, 3);
						// Removal happens before the switch, so any broadcast ordinal is ticked
						// off, even one without a case below.
						RemoveRequiredMessage(GetAtomMessageFromOrdinalString(ordinal));

						switch (GetAtomMessageFromOrdinalString(ordinal))
						{
							case eAtomMessage.amApplicationIDQueryResponse:
								// The WParam of a reply is the replier's window handle, and from
								// now on only that sender is accepted.
								LaunchingApplicationID = m.WParam.ToInt32();
								break;
							case eAtomMessage.amDatabaseTypeQueryResponse:
								// Payload "2" gives SqlServer, "1" gives Advantage, and anything
								// else gives None.
								if (data == "2")
								{
									DatabaseType = DatabaseProvider.SqlServer;
								}
								else if (data == "1")
								{
									DatabaseType = DatabaseProvider.Advantage;
								}
								else
								{
									DatabaseType = DatabaseProvider.None;
								}
								break;
							case eAtomMessage.amADOSharedDatasourceQueryResponse:
								SharedDataSource = data;
								break;
							case eAtomMessage.amADOSharedInitialCatalogQueryResponse:
								SharedInitialCatalog = data;
								break;
							case eAtomMessage.amADOPracticeDatasourceQueryResponse:
								PracticeDataSource = data;
								break;
							case eAtomMessage.amADOPracticeInitialCatalogQueryResponse:
								PracticeInitialCatalog = data;
								break;
							case eAtomMessage.amSharedDatabaseUserIDQueryResponse:
								SharedDatabaseUserID = data;
								break;
							case eAtomMessage.amSharedDatabasePasswordQueryResponse:
								SharedDatabasePassword = data;
								break;
							case eAtomMessage.amPracticeUserIDQueryResponse:
								PracticeUserID = data;
								break;
							case eAtomMessage.amPracticeUserPasswordQueryResponse:
								PracticeUserPassword = data;
								break;
							case eAtomMessage.amPracticeUserCodeQueryResponse:
								LoggedInUserName = data;
								break;
							case eAtomMessage.amPracticeNameQueryResponse:
								PracticeName = data;
								break;
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Parse or lookup failures are shown through HL7MessageBox.Show and not rethrown,
				// so the window procedure keeps running.
				HL7MessageBox.Show(ex.Message);
			}
		}

		/// <summary>
		/// Outgoing atoms carry only the type character and the ordinal, with no data part.
		/// </summary>
		public void SendAtomMessage(eMessageType msgType, eAtomMessage AtomMessage)
		{
			string s = "";

			switch (msgType)
			{
				// These two cases produce the same characters that GetMessageTypeChar would.
				case eMessageType.mtPing:
					s = "0";
					break;
				case eMessageType.mtBroadcast:
					s = "1";
					break;
				default:
					s = GetMessageTypeChar(msgType).ToString();
					break;
			}

			s += GetAtomMessageOrdinalString(AtomMessage);

			// The atom is deleted only after SendMessage returns, which is after the receivers
			// have read its name during the broadcast.
			ushort atom = GlobalAddAtom(s);
			IntPtr lParam = new IntPtr(atom);
			IntPtr wParam = m_hWnd;
			IntPtr Result = SendMessage(HWND_BROADCAST, MessageID, wParam, lParam);
			GlobalDeleteAtom(atom);
		}
	}	//	AtomCommunication
	#endregion
}	//BelriBex.Common.Interprocess
