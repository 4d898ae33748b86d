using System;
using System.Collections.Generic;
using System.Text;
using System.IO;

namespace BelriBex.Edi.Rules
{
	/// <summary>
	/// Holds one claim's transmission rows keyed by loop and segment, applies rule edits and
	/// deletions, and rebuilds the rows in definition order with ToString.
	/// </summary>
	public class RulesXMT
	{
		/// <summary>
		/// The 0x0C character separates the fixed-width row prefix from the segment data; the
		/// segment name starts right after it.
		/// </summary>
		private const char LINE_FEED = (char)0x0C;
		private const string XMT_LIST = "X";
		private const string MISSING_LIST = "M";
		private const string DELETED_LIST = "D";
		
		/// <summary>
		/// These bounds are index values from the 837 definition dictionary, compared against the
		/// keys of the sorted claim items.
		/// </summary>
		private const int LOOP_2000B_START = 108;
		private const int LOOP_2400_START = 398;
		private const int LOOP_2400_END = 495;
		private const int LOOP_2440_END = 569;

		Dictionary<string, string[]> _xmt_dict = new Dictionary<string, string[]>();

		Dictionary<string, List<string>> _missing_segments_dict = new Dictionary<string, List<string>>();

		/// <summary>
		/// A segment definition index maps to a single entry, so a later segment with the same
		/// index replaces the earlier one.
		/// </summary>
		SortedDictionary<double, string> _claim_items_dict = new SortedDictionary<double, string>(); // the KEY is the index of the segment, the VALUE is the name of the segment_list indicator

		string _xmt_data;

		Dictionary<string, double> _def_837;

		/// <summary>
		/// This value is never read or changed.
		/// </summary>
		int _indexer_2400 = 0;

		string _chart_num;

		int _unique_cntr = 0;
		
		const string LOOP_2400 = "2400";
		string _rule_info_data;

		bool _process_single_loop_only;

		System.Text.StringBuilder _buffer_2400_loops;

		// read the xmt and load the dictionary
		public RulesXMT(string sXMTData, Dictionary<string, double> dict837_def, bool bSingleLoopOnly)
		{
			_xmt_data = sXMTData;
			_def_837 = dict837_def;
			_process_single_loop_only = bSingleLoopOnly;
			_buffer_2400_loops = new System.Text.StringBuilder();

			// Parsing runs once at construction, so the rule updates and ToString always work on
			// the already loaded rows.
			ProcessXMT();
		}

		#region RULES methods
		/// <summary>
		/// Rule scopes come without the "Loop" prefix; unknown scopes go to the missing list
		/// instead of failing the update.
		/// </summary>
		private void Update_XMT_Dictionary_With_Rules(string sLoop_Segment, int iFieldIdx, string sValue)
		{
			// look for the loop_segment in the XMT_plist and update the Field
			try
			{
				string _sLoop_Segment = "Loop" + sLoop_Segment;
				// This writes into the array split from the row, so a field index past the row's
				// field count ends in the IndexOutOfRange branch, which extends the row.
				_xmt_dict[_sLoop_Segment][iFieldIdx] = sValue;

				// add the 'claim items to be printed' to the sorted dict
				Add_Claim_Item(XMT_LIST, sLoop_Segment);
				Console.WriteLine(sLoop_Segment + ":Found");
			}
			catch (KeyNotFoundException)
			{
				Console.WriteLine(sLoop_Segment + ":NOT Found XMT");
				// The claim-level pass keeps the 2400 rows as text, and the loop-level pass applies
				// the rules of each 2400 loop, so they are not added as new segments here.
				if (_process_single_loop_only == false && sLoop_Segment.StartsWith(LOOP_2400))
					return;

                // MISSING segments!!! This can happen when the Rules add a new segment.
				Add_Missing_Segment_Item(sLoop_Segment, iFieldIdx, sValue);
			}
			catch (IndexOutOfRangeException)
			{
				Console.WriteLine(sLoop_Segment + ":Index NOT Found");
				// actually, this should not happen!
				if (iFieldIdx >= 0)
				{
					string[] _row = _xmt_dict["Loop" + sLoop_Segment];
					Array.Resize(ref _row, iFieldIdx + 1);
					_row[iFieldIdx] = sValue;
					_xmt_dict["Loop" + sLoop_Segment] = _row;
					Add_Claim_Item(XMT_LIST, sLoop_Segment);
				}
			}
		}

		/// <summary>
		/// Pads the list with empty fields until the index exists. Example: a list of 3 items and
		/// index 5 gives last index 2, so 3 blanks are added and index 5 is set.
		/// </summary>
		private void Update_Missing_Segment_Item(string sLoop_Segment, int iFieldIdx, string sValue)
		{
			try
			{
				_missing_segments_dict[sLoop_Segment][iFieldIdx] = sValue;
			}
			catch (ArgumentOutOfRangeException)
			{
				int _additional_members_to_add = 0;
				// GetFieldList always puts the segment name first, so a list with zero items does
				// not occur through Add_Missing_Segment_Item.
				if(_missing_segments_dict[sLoop_Segment].Count==0)
				{
					// empty list, add n number of additional members.
					_additional_members_to_add = iFieldIdx;
				}
				else
				{
					int _last_index = _missing_segments_dict[sLoop_Segment].Count - 1;
					if (iFieldIdx > _last_index)
					{
						_additional_members_to_add = iFieldIdx - _last_index;
					}	
				}
				
				// add the missing ones
				if (_additional_members_to_add > 0)
				{
					for (int i = 0; i < _additional_members_to_add; i++)
						_missing_segments_dict[sLoop_Segment].Add(""); // add an empty member
				}
				// Now you can copy the existing member
				_missing_segments_dict[sLoop_Segment][iFieldIdx] = sValue;
			}
		}

		/// <summary>
		/// Every failure here is written to the console and swallowed, so a bad rule never stops
		/// the other updates.
		/// </summary>
		public void Add_Missing_Segment_Item(string sLoop_Segment, int iFieldIdx, string sValue)
		{
			// look for the loop_segment in the XMT_plist and update the Field
			try
			{
				if (_missing_segments_dict.ContainsKey(sLoop_Segment))
				{
					Update_Missing_Segment_Item(sLoop_Segment, iFieldIdx, sValue);
						Console.WriteLine(sLoop_Segment + ":Found in MISSING");
				}
				else
				{
					// add the dict item
					_missing_segments_dict.Add(sLoop_Segment, GetFieldList(sLoop_Segment));
					Update_Missing_Segment_Item(sLoop_Segment, iFieldIdx, sValue);
					Console.WriteLine(sLoop_Segment + ":ADDED in MISSING");
				}

				// add the 'claim item to be printed' in the sorted dict
				Add_Claim_Item(MISSING_LIST, sLoop_Segment);
			}
			catch(Exception e)
			{
				Console.WriteLine("Add_Missing_Segment_Item[" + sLoop_Segment + "]" + e.Message);
				Console.WriteLine("");
			}
		}

		/// <summary>
		/// The list indicator is appended as the last "_" part, for example "2300_REF_X". ToString
		/// splits on that final underscore.
		/// </summary>
		private void Add_Claim_Item(string sListIndicator, string sLoop_Segment)
		{
			// sLoop_Segment = 'NM1'
			// sLoop_Segment = '2300_REF'
			// sLoop_Segment = '2000A_2010AA_REF'
			try
			{
				// get the loop/segment index
				double _lIndex = _def_837[sLoop_Segment];
				string _sValue = sLoop_Segment + "_" + sListIndicator;

				if (_claim_items_dict.ContainsKey(_lIndex) == false)
				{
					// add the item
					_claim_items_dict.Add(_lIndex, _sValue);
				}
				else
				{
					_claim_items_dict[_lIndex] = _sValue;
				}
			}
			catch (Exception e)
			{
				Console.WriteLine("Add_Claim_Item[" + sLoop_Segment + "]" + e.Message);
				Console.WriteLine("");
			}
		}
		private int GetSegmentSize(string sLoop_Segment)
		{
			int _size = 0;

			return _size;
		}
		/// <summary>
		/// Returns a list that holds the segment name, then the qualifier when there is one. The
		/// last "_" part is split at "|", so "2300_REF|G1" gives "REF", "G1".
		/// </summary>
		private List<string> GetFieldList(string sLoop_Segment)
		{
			List<string> _field;
			_field = new List<string>(); // field list can vary - need to be checked at runtime!

			// add the segment name as the first item in the array!
			_field.Add(string.Empty);
			int iLastScopeIndex = sLoop_Segment.LastIndexOf('_');
			sLoop_Segment = sLoop_Segment.Substring(iLastScopeIndex + 1);
			_field[0] = GetSegmentNameOnly(sLoop_Segment);
			string sQualifier = GetQualifier(sLoop_Segment);
			if (sQualifier != string.Empty)
				_field.Add(sQualifier);
			
			return _field;
		}

		private List<string> GetFieldArray(string sLoop_Segment, int iSize)
		{
			List<string> _field;

			_field = new List<string>(); // field list can vary - need to be checked at runtime!

			for (int i = 0; i < iSize; i++)
			{
				_field.Add(string.Empty);
			}

			// add the segment name as the first item in the array!
			int iLastScopeIndex = sLoop_Segment.LastIndexOf('_');
			sLoop_Segment = sLoop_Segment.Substring(iLastScopeIndex + 1);
			_field[0] = GetSegmentNameOnly(sLoop_Segment);

			return _field;
		}

		/// <summary>
		/// Returns the text after the first '|', but only when '|' is not the first character.
		/// Example: "02|8" gives "8".
		/// </summary>
		public string GetQualifier(string sField)
		{
			string sQualifier = string.Empty;
			if (string.IsNullOrEmpty(sField) == false)
			{
				int index = sField.IndexOf('|');
				if (index > 0)
					sQualifier = sField.Substring(index + 1);
			}

			return sQualifier;
		}
	#endregion

		#region RULES to UPDATE and DELETE
		/// <summary>
		/// This method does not handle deletes
		/// </summary>
		/// <param name="rulesDict"></param>
		public void Update(Dictionary<string, string> rulesDict)
		{
			Update(rulesDict, null);
		}

		/// <summary>
		/// Keys use the form scope_field or scope_field|qualifier. Example: "2300_REF_02|G1"
		/// becomes scope "2300_REF|G1" with field 2, which matches the keys FormatKey builds.
		/// </summary>
		public void Update(Dictionary<string, string> rulesDict, List<string> lstDeletes)
		{
			//	1000A_Submitter_REF_8	123456789012345
			//	2000A_Billing_Provider_REF_8	123456789012345
			//	2000B_Subscriber_HL_4	0		This will be marked with the loop indicator 'X'
			//	2000B_Subscriber_REF_8	123456789012345

			foreach (KeyValuePair<string, string> kvp in rulesDict)
			{
				int _idx = kvp.Key.LastIndexOf("_");
				string sScope = kvp.Key.Substring(0, _idx);
				string sField = kvp.Key.Substring(_idx + 1);

				// extract the qualifier!
				string sQualifier = GetQualifier(sField);

				if (sQualifier != string.Empty)
				{
					// Only the first two characters are kept, so the field number must be exactly
					// two digits when a qualifier follows.
					sField = sField.Substring(0, 2);
					sScope = sScope + "|" + sQualifier;
				}
				// A field that is not numeric throws a FormatException here, and it is not caught.
				int _iSIdx = Convert.ToInt32(sField);

				// All updates run before the deletes, so a deleted loop is dropped even if a rule
				// has just changed it.
				Update_XMT_Dictionary_With_Rules(sScope, _iSIdx, kvp.Value);
			}

			// delete loops if any.
			DeleteLoops(lstDeletes);
		}

		public void Remove_Loop(string sLoop)
		{
			Remove(sLoop,null);
		}

		public void Remove_Segments(string sLoop, string sSegment)
		{
			Remove(sLoop, sSegment);
		}
		
		// this method will mark for deletion the Loop + Segment (or Loop or Segment 
		// i.e. "2010AA_NM1"
		//      "2010AA"
		private void Remove(string sLoop, string sSegment)
		{
			string sLoopSegment = sLoop;
			if (string.IsNullOrEmpty(sSegment) == false)
				sLoopSegment = sLoopSegment + "_" + sSegment;

			// since we cannot remove an Object from an 'Array' we have to mark them for deletion
			// and later remove them when producing 'XMT' data for final output.
			// In addition to a possibility that we delete more than one entry (i.e. Dependent Name)
			// we will need to 'go forward in the list' to see how many entries we have to 'delete!'

			bool bLocated = false;
			string sPrevLoopSegment = string.Empty;
			List<double> lstDelete = new List<double>();

				// Marks the first matching entry and any directly following entries with the same
				// value. The loop stops at the first different value after a match.
				foreach (KeyValuePair<double, string> kvp in _claim_items_dict)
				{
					// This is a prefix match, so "2010A" would also match "2010AA" entries.
					if (kvp.Value.StartsWith(sLoopSegment))
					{
						lstDelete.Add(kvp.Key);
						bLocated = true;
						sPrevLoopSegment = kvp.Value;
					}
					if (bLocated && sPrevLoopSegment != kvp.Value)
					{
						break;
					}
					sPrevLoopSegment = kvp.Value;
				}

			foreach (double ald in lstDelete)
			{
				double d = ald;
				// "DELETED_D" parses in ToString to list indicator "D", so the entry is skipped
				// but keeps its position.
				_claim_items_dict[d] = "DELETED_D";
			}
		}

		private void DeleteLoops(List<string> lstDeletes)
		{
			if (lstDeletes != null && lstDeletes.Count > 0)
			{
				foreach (string s in lstDeletes)
				{
					Remove(s, null);
				}
			}
		}

		#endregion

		#region XMT methods
		private void ProcessXMT()
		{
			StringReader row_reader = new StringReader(_xmt_data);
			string _sRow;

			while (true)
			{
				_sRow = row_reader.ReadLine();
				if (_sRow == null)
					return;

				if (_sRow.StartsWith("RuleInfo"))
				{
					_rule_info_data = _sRow;
				}
				else if (_process_single_loop_only == false && _sRow.StartsWith("Loop" + LOOP_2400))
				{
					// WE DO NOT UPDATE THE _XMT_DICT to save memory space
					_buffer_2400_loops.AppendLine(_sRow);
				}
				else
				{
					Populate_XMT_Dictionary(_sRow);
				}

			}

		}

		private void Populate_XMT_Dictionary(string sRow)
		{
			// The first 11 characters hold the padded loop name. ToString writes it back with
			// PadRight(11).
			string sLoop = sRow.Substring(0, 11).TrimEnd();

			// get the LF (0x0C) index => this should be the last point to search.

			int iLF = sRow.IndexOf(LINE_FEED) + 1;

			// A row with no 0x0C makes iLF 0, so the segment is read from the start of the row. A
			// segment with no '*' after it throws.
			int iSegEndIdx = sRow.IndexOf('*', iLF);
			string sSegment = sRow.Substring(iLF, iSegEndIdx - iLF);
			string sSegData = sRow.Substring(iLF);

			string[] sRowData = sSegData.Split('*');

			if (string.IsNullOrEmpty(_chart_num))
			{
				// The chart number is the text between column 11 and the 0x0C. The first row with
				// a non-blank chart number sets it.
				string sTmp = sRow.Substring(11, (iLF - 1) - 11); // position of '*' in 'chart nbr' is always 1 smaller than the 'LineFeed Index' i.e. 539 - 1
				sTmp = sTmp.Trim();
				if (sTmp.Length > 0)
				{
					_chart_num = sTmp;
					Console.WriteLine(_chart_num);
				}
			}

				string sUnique = sLoop + "_" +  sSegment;

				// check for date/PRV qualifiers, REF, NM1 segments that could repeat in the 'same' LOOP!
				sUnique = FormatKey(sUnique, sRowData);
								
				// Add throws on a duplicate key, so two same-named rows in a loop with no
				// qualifier stop parsing.
				_xmt_dict.Add(sUnique, sRowData);
				if(sUnique.StartsWith("Loop"))
					sUnique = sUnique.Substring(4);
				// we add the segment in the 'claim segments' sorted dictionary using the original LOOP NAME.
				// we are only storing 'loop/segment names' since we do not access the value any where.
				Add_Claim_Item(XMT_LIST, sUnique);
		}

		/// <summary>
		/// DTP and REF keys get their first data element appended, for example "Loop2300_REF|G1",
		/// so repeated segments stay apart.
		/// </summary>
		private string FormatKey(string sKey, string[] arrSegmentData)
		{
			string sFinalKey = sKey;

			if (sKey.EndsWith("_DTP"))
			{
				sFinalKey = sKey + "|" + arrSegmentData[1];
			}
			else if (sKey.EndsWith("_REF"))
			{
				sFinalKey = sKey + "|" + arrSegmentData[1];
			}
			return sFinalKey;
		}

		private string GetSegmentNameOnly(string sSegData)
		{
			if(string.IsNullOrEmpty(sSegData) == false)
			{
				int index = sSegData.IndexOf('|');
				if (index > 0)
				{
					sSegData = sSegData.Remove(index);
				}
			}
			return sSegData;
		}

		/// <summary>
		/// This hides object.ToString rather than overriding it, so a call through an object
		/// reference does not reach it.
		/// </summary>
		public string ToString()
		{
			StringBuilder sb = new StringBuilder();
			bool bIs2330Printed = false;

			foreach (KeyValuePair<double, string> kvp in _claim_items_dict)
			{
				int index = kvp.Value.LastIndexOf("_");

				int len = kvp.Value.Length;

				string sListIndicator = kvp.Value.Substring(index+1,1);

				string sRightHStr = kvp.Value.Substring(0, index);

				double d = kvp.Key;
				string sVal = string.Empty;
				// XMT items lost their "Loop" prefix when added; it is added back if the name
				// starts with a digit so the dictionary lookup matches.
				string sSeglist = char.IsDigit(sRightHStr[0]) ? "Loop" + sRightHStr : sRightHStr;

				if (sListIndicator == XMT_LIST)
				{
					// from the dictionary
					sVal = string.Join("*", _xmt_dict[sSeglist]);

				}
				else if (sListIndicator == MISSING_LIST)
				{
					// from the 'MISSING' list
					sVal = string.Join("*", _missing_segments_dict[sRightHStr].ToArray());
				}
				else if (sListIndicator == DELETED_LIST)
				{
					// INTENTIONALLY Skip this item!!! since it has been 'deleted'
					continue;
				}
				// Drops the segment name, leaving the loop part of the key for the prefix column.
				sSeglist = sSeglist.Substring(0, sSeglist.LastIndexOf("_"));
				sSeglist = sSeglist.PadRight(11);
				string sOptional = string.Empty;
				// Patient loops get the chart number padded to 10; other loops get 9 spaces.
				sOptional = sOptional.PadRight(9);

				if (IsPatientLoop(d))
				{
					if (_chart_num != null)
						sOptional = _chart_num.PadRight(10);
				}
				// The buffered 2400 rows are written once, just before the first item past the
				// 2400 loop range, which puts them back in loop order.
				if (bIs2330Printed == false && PrintCharges(d))
				{
					sb.Append(GetCharges());
					bIs2330Printed = true;
				}

					sb.AppendFormat("{0}{1}{2}{3}\r\n", sSeglist, sOptional, (char)0x0C, sVal);
			}

			// If no item comes after 2400, the charges are still written at the end, before
			// RuleInfo.
			if (bIs2330Printed == false)
			{
				// this loop is a work around for EP which has no 'LOOP 2400'
				sb.Append(GetCharges());
			}

			if (string.IsNullOrEmpty(_rule_info_data) == false)
			{
				sb.Append(_rule_info_data);
			}
			
			return sb.ToString();
		}

		private bool IsPatientLoop(double loop_index)
		{
			// check if loop index is between 2000B & 2440 
			return (loop_index >= LOOP_2000B_START && loop_index <= LOOP_2440_END);
		}

		private bool PrintCharges(double loop_index)
		{
			bool bPrint = false;

			// handling EP loops
			if (_process_single_loop_only == false)
			{
				bPrint = (loop_index > LOOP_2400_END);
			}

			return bPrint;
		}

		private string GetCharges()
		{
			// print charges data!
			string sCharges = string.Empty;

			if (_buffer_2400_loops != null )
			{
				sCharges = _buffer_2400_loops.ToString();
			}

			return sCharges;
		}
		#endregion
	}
}
