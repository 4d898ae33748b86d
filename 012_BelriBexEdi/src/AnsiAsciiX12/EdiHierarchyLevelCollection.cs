using System.Collections.Generic;
using BelriBex.Common;

namespace BelriBex.Edi.AnsiAsciiX12
{
	/// <summary>
	/// The HL loops of a 271 interchange, keyed by Edi271HierarchyLevels (1 information source,
	/// 2 information receiver, 3 subscriber, 4 dependent). Setting Content reads the interchange.
	/// </summary>
	public class EdiHierarchyLevelCollection
	{
		private string _content;
		private Dictionary<int, EdiHierarchyLevel> _ediHierarchyLevels;

		public EdiHierarchyLevelCollection()
		{
			_content = string.Empty;
			_ediHierarchyLevels = new Dictionary<int, EdiHierarchyLevel>();
		}

		public Dictionary<int, EdiHierarchyLevel> EdiHierarchyLevels
		{
			get { return _ediHierarchyLevels; }
		}

		/// <summary>
		/// The X12 text. Each HL starts a level chosen by its level code (HL03: 20, 21, 22 or 23);
		/// the level holds the HL and the segments after it up to the next HL or the SE. A level
		/// code that comes again (a second subscriber) does not replace the first one, and other
		/// level codes are not kept.
		/// </summary>
		public string Content
		{
			get { return _content; }
			set
			{
				_content = value;
				_ediHierarchyLevels.Clear();

				EdiHierarchyLevel level = null;
				foreach (EdiSegment segment in EdiSegment.ReadSegments(value))
				{
					if (segment.Header == "HL")
					{
						level = null;
						int key = GetHierarchyLevelKey(segment);
						if (key > 0 && !_ediHierarchyLevels.ContainsKey(key))
						{
							level = new EdiHierarchyLevel();
							_ediHierarchyLevels.Add(key, level);
						}
					}
					else if (segment.Header == "SE")
					{
						level = null;
					}

					if (level != null)
					{
						level.Segments.Add(segment);
					}
				}
			}
		}

		private static int GetHierarchyLevelKey(EdiSegment hl)
		{
			string levelCode = string.Empty;
			foreach (EdiElement element in hl.Elements)
			{
				if (element.SegmentElementID == 3)
				{
					levelCode = element.Content;
				}
			}

			switch (levelCode)
			{
				case "20":
					return (int)Edi271HierarchyLevels.InformationSourceLoop;
				case "21":
					return (int)Edi271HierarchyLevels.InformationReceiverLoop;
				case "22":
					return (int)Edi271HierarchyLevels.SubscriberLoop;
				case "23":
					return (int)Edi271HierarchyLevels.DependentLoop;
				default:
					return 0;
			}
		}
	}
}
