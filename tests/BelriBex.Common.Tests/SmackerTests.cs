using System.Collections.Generic;
using System.IO;
using BelriBex.Common.DataSets;
using BelriBex.Common.Utilities;
using Xunit;

namespace BelriBex.Common.Tests
{
	// Identifiers shortened to the EMR's field size, kept unique against the HL7Smack table.
	public class SmackerTests
	{
		// The HL7 interface sets up its product before it parses or maps anything.
		public SmackerTests()
		{
			ApplicationSettings.CurrentBelriBex = eBelriBexs.HL7Messenger;
		}

		private static SharedDb.HL7SmackSettingsDataTable Settings(eLibraries library, int emrSize, int coreSize)
		{
			var settings = new SharedDb.HL7SmackSettingsDataTable();
			settings.Rows.Add(library.ToString(), emrSize, coreSize, coreSize);
			return settings;
		}

		[Fact]
		public void ALongCodeIsCutAndGetsADigitWhenTheCutIsTaken()
		{
			var smacked = new SharedDb.HL7SmackDataTable();
			smacked.Rows.Add("Procedure", "ABCDEXYZ", "ABCDE");
			var settings = Settings(eLibraries.Procedure, 5, 10);

			string value = "ABCDEFGH";
			Assert.True(Smacker.SmackLibrary(ref value, ref smacked, settings, EProducts.MEDISOFT, false, false));
			Assert.Equal("ABCD0", value);

			value = "ABCDEXYZ";
			Assert.False(Smacker.SmackLibrary(ref value, ref smacked, settings, EProducts.MEDISOFT, false, false));
			Assert.Equal("ABCDE", value);

			// The practice side's field is wider than the EMR's: the value stays as it is.
			value = "ABCDEFGH";
			Assert.True(Smacker.SmackLibrary(ref value, ref smacked, Settings(eLibraries.Procedure, 5, 4), EProducts.MEDISOFT, false, false));
			Assert.Equal("ABCDEFGH", value);

			value = "ABCDEFGH";
			Assert.False(Smacker.SmackLibrary(ref value, ref smacked, new SharedDb.HL7SmackSettingsDataTable(), EProducts.MEDISOFT, false, false));
		}

		// A new provider is stored through the subscriber, and the cross-reference files are rewritten.
		[Fact]
		public void ANewProviderIsMappedAndTheCrossReferenceFilesAreWritten()
		{
			string dir = Path.Combine(Path.GetTempPath(), "belribex-smack-" + Path.GetRandomFileName());
			Directory.CreateDirectory(Path.Combine(dir, "DemSch"));
			Directory.CreateDirectory(Path.Combine(dir, "BillCode"));
			ApplicationSettings settings = ApplicationSettings.appSettings();
			settings.DemSchCrossRefLocation = dir + "\\DemSch\\DemSch_Pvid.ref";
			settings.BillCodeCrossRefLocation = dir + "\\BillCode\\BillCode_Pvid.ref";
			var table = new SharedDb.HL7SmackDataTable();
			UpdateSmackTableDelegate store = args =>
			{
				foreach (KeyValuePair<string, string> pair in args.ValuesToAdd)
					table.Rows.Add(args.Library.ToString(), pair.Key, pair.Value);
				return table;
			};
			Smacker.SubscribeUpdateSmackTableEvent(store);
			try
			{
				var smacked = new SharedDb.HL7SmackDataTable();
				string provider = "ROBERTSON";
				Assert.True(Smacker.SmackLibrary(ref provider, ref smacked, Settings(eLibraries.Provider, 5, 10), EProducts.WELNENIX, false, false));
				Assert.Equal("ROBER", provider);

				provider = "ROBERTS";
				Assert.True(Smacker.SmackLibrary(ref provider, ref smacked, Settings(eLibraries.Provider, 5, 10), EProducts.WELNENIX, false, false));
				Assert.Equal("ROBE0", provider);

				string[] map = File.ReadAllLines(Path.Combine(dir, "DemSch", "DemSch_Pvid_Map.txt"));
				Assert.Contains("ROBERTSON | ROBER", map);
				Assert.Contains("ROBERTS | ROBE0", map);
				Assert.Contains("ROBE0 | ROBE0", File.ReadAllLines(Path.Combine(dir, "BillCode", "BillCode_Pvid.ref")));
			}
			finally
			{
				Smacker.UnSubscribeUpdateSmackTableEvent(store);
				settings.DemSchCrossRefLocation = null;
				settings.BillCodeCrossRefLocation = null;
				Directory.Delete(dir, true);
			}
		}
	}
}
