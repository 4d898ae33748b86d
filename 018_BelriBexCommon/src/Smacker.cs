/*
 * Maps an incoming provider identifier to a code no longer than the Practice Partner size limit.
 * It reuses an existing pair from an HL7Smack table or makes a free code by replacing the last
 * character with a digit. It also keeps the DemSch and BillCode cross-reference files on disk in
 * step with that table. SmackLibrary is the entry point: it reads size limits from the first
 * settings row and calls CreatedNewSmackValue, which truncates the value and checks it against the
 * table through HasProviderIdBeenSmacked. For an unseen provider it backs up and reloads the
 * DemSch file, asks the UpdateSmackTable subscriber for a refreshed table, records the new pair
 * and rewrites the cross-ref files. The table is passed by ref and replaced by whatever the
 * handler returns, so the caller holds the refreshed table afterward.
 */
using System;
using System.Collections.Generic;
using System.IO;
using BelriBex.Common.Logging;
using BelriBex.Common.Utilities;
using HL7SmackDataTable = BelriBex.Common.DataSets.SharedDb.HL7SmackDataTable;
using HL7SmackSettingsDataTable = BelriBex.Common.DataSets.SharedDb.HL7SmackSettingsDataTable;
using HL7SmackRow = BelriBex.Common.DataSets.SharedDb.HL7SmackRow;

namespace BelriBex.Common
{
    public static class Smacker
    {
        /// <summary>
        /// The only way this class gets a refreshed table: SmackLibrary raises it with pairs to add
        /// and assigns the returned table to smackValues. With no subscriber the provider path
        /// saves nothing and ends with false. With several handlers attached, the delegate's return
        /// value is the last handler's result.
        /// </summary>
        public static event UpdateSmackTableDelegate UpdateSmackTable;

        /// <summary>
        /// Will determine if the value will get smacked based off of the HL7Settings
        /// </summary>
        /// <param name="valueToSmack"></param>
        /// <param name="smackValues"></param>
        /// <param name="smackSettings"></param>
        /// <param name="coreProduct"></param>
        /// <param name="forceSmack"></param>
        /// <param name="fromEMRtoPM"></param>
        /// <returns>Should the Hl7 service smack the value and return the modified value or should it leave it alone and return it untouched.</returns>
        public static bool SmackLibrary(ref string valueToSmack, ref HL7SmackDataTable smackValues, HL7SmackSettingsDataTable smackSettings, EProducts coreProduct, bool forceSmack, bool fromEMRtoPM)
        {
            // Null settings, or settings with no rows, skip all work and return false with
            // valueToSmack untouched.
            if (smackSettings != null)
            {
                if (smackSettings.Rows.Count > 0)
                {
                    // Stays true for the rest of this method. CreatedNewSmackValue takes it by
                    // value, so its reset to false there does not flow back here. It is returned
                    // directly only in the too-long branch of the forced path.
                    bool needToSaveSmackedValue = true;
                    // Kept because CreatedNewSmackValue rewrites valueToSmack in place. The value
                    // must be restored before the recheck and is used as the key of the new pair.
                    string originalValueToSmack = valueToSmack;

                    // Only the first settings row is read, for both sizes and the library name.
                    int practicePartnerSize = smackSettings[0].PracticePartnerSize;
                    // The core product size is used only in the forced branch, to decide whether a
                    // value longer than the Practice Partner limit may be shortened.
                    int coreProductSize = 0;

                    if (coreProduct == EProducts.WELNENIX)
                    {
                        coreProductSize = smackSettings[0].WelnenixSize;
                    }
                    else
                    {
                        coreProductSize = smackSettings[0].MedisoftSize;
                    }

                    if (ApplicationSettings.appSettings().LogEvents)
                    {
                        BelriBexLogging.WriteEventLogFile(String.Concat("Smacking values; valueToSmack: ", originalValueToSmack, ". PomisSize: ", coreProductSize, ". PracticePartnerSize: ", practicePartnerSize));
                    }

                    // A provider library without force takes the lookup-and-save path. Any other
                    // library, or a forced call, goes to the else branch, which only computes a
                    // value and touches neither the table nor the files. The setting is trimmed
                    // and lower-cased, and the enum name is lower-cased, so the match ignores
                    // case.
                    if ((smackSettings[0].Library.ToLower().Trim() == eLibraries.Provider.ToString().ToLower() && forceSmack == false))
                    {
                        if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Smacking a provider and forceSmack is false"); }
                        // True means no row matched, so valueToSmack holds a new candidate. False
                        // means an existing mapping was found and valueToSmack now holds it, or
                        // every digit candidate was taken; in that case the method falls through
                        // to return false.
                        bool providerSmacked = CreatedNewSmackValue(ref valueToSmack, needToSaveSmackedValue, practicePartnerSize, smackValues, fromEMRtoPM);

                        if (providerSmacked)
                        {
                            if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Provider we are smacking has not previously been smacked. Loading crossref files."); }


                            //Back up the original cross ref files if they need backed up.
                            if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Verifying original dem sch crossref file has been backed up."); }
                            // The backups run before UpdateCrossRefFiles overwrites the .ref
                            // files, so the Original copies keep the contents from before the
                            // first save. Once an Original file exists, later calls leave it
                            // alone.
                            BackupCrossRefFile(GetDemSchLocation());

                            if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Verifying original bill code crossref file has been backed up."); }
                            BackupCrossRefFile(GetBillCodeLocation());

                            // The DemSch file's pairs are what the handler receives. The bill code
                            // file is backed up but not read here.
                            Dictionary<string, string> currentSavedPvIds = LoadCrossRefFiles(GetDemSchLocation());

                            // Null comes only from an unexpected read error; a missing file or
                            // folder yields an empty dictionary instead.
                            if (currentSavedPvIds == null)
                            {
                                throw new BelriBexError("There was an error loading the Dem Sch CrossRef file. See the error log for more details.");
                            }

                            if (UpdateSmackTable != null)
                            {
                                // The handler gets every pair from the file exactly as
                                // LoadCrossRefFiles split it, with untrimmed key and value. Its
                                // returned table replaces the caller's table.
                                smackValues = UpdateSmackTable(new UpdateSmackTableEventArgs(currentSavedPvIds, eLibraries.Provider));

                                //recheck this provider id for smacking
                                valueToSmack = originalValueToSmack;
                                // Rechecking against the refreshed table catches a provider that
                                // was already in the file but missing from the in-memory table.
                                // The restore on the line above is needed because the first call
                                // truncated or digit-replaced the value.
                                providerSmacked = CreatedNewSmackValue(ref valueToSmack, needToSaveSmackedValue, practicePartnerSize, smackValues, fromEMRtoPM);

                                // Still unseen after the reload. The recursive call with
                                // forceSmack true takes the else branch and runs
                                // CreatedNewSmackValue on the candidate, which may change
                                // valueToSmack again; its boolean is ignored. The
                                // original-to-final pair is then sent as the only entry, and the
                                // returned table replaces smackValues before every cross-ref file
                                // is rewritten from it.
                                if (providerSmacked)
                                {
                                    //At this point, we need to smack a value so that we can call SmackLibrary again.
                                    SmackLibrary(ref valueToSmack, ref smackValues, smackSettings, coreProduct, true, fromEMRtoPM);
                                    //Add new smack value to dictionary and reload the smackValues
                                    Dictionary<string, string> tempDic = new Dictionary<string, string>();
                                    // The key is the full original id, not the truncated one. For
                                    // example, "SMITHJ" maps to "SMI0".
                                    tempDic.Add(originalValueToSmack, valueToSmack);
                                    smackValues = UpdateSmackTable(new UpdateSmackTableEventArgs(tempDic, eLibraries.Provider));

                                    //Update cross ref files with current smack values
                                    UpdateCrossRefFiles(smackValues);

                                    //Return the smacked value as well as the the original value back to the service.
                                    return true;
                                }
                                else
                                {
                                    // The provider was found in the refreshed table, so only the
                                    // files are rewritten, and valueToSmack holds the existing
                                    // code. UpdateCrossRefFiles returns true on success and
                                    // rethrows on failure.
                                    if (UpdateCrossRefFiles(smackValues))
                                    {
                                        return true;
                                    }
                                    else
                                    {
                                        BelriBexLogging.WriteErrorLogFile("Error saving latest Provider Codes in Cross Ref files. HL7 Messages may fail if CrossRef files are not correct.");
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // Reached for a forced call or a non-provider library. The table is only
                        // read here, and no file or event is touched.
                        if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile(String.Concat("Smacking " + valueToSmack + " and force smack is true")); }
                        // A value within the limit goes straight to the lookup. For example, with
                        // a limit of 5, "ABC" is checked as it is.
                        if(valueToSmack.Length <= practicePartnerSize)
                        {
                            return CreatedNewSmackValue(ref valueToSmack, needToSaveSmackedValue, practicePartnerSize, smackValues, fromEMRtoPM);
                        }
                        else
                        {
                            // The value is longer than the Practice Partner limit. It is truncated
                            // and looked up only when that limit does not exceed the core product
                            // size. For example, with a Practice Partner limit of 6 and a core
                            // size of 4, "ABCDEFG" is returned unchanged with true.
                            if(practicePartnerSize <= coreProductSize)
                            {
                                return CreatedNewSmackValue(ref valueToSmack, needToSaveSmackedValue, practicePartnerSize, smackValues, fromEMRtoPM);
                            }
                            else
                            {
                                return needToSaveSmackedValue;
                            }
                        }
                    }
                }
            }

            // Reached when the settings are missing or empty, when an existing mapping was reused
            // on the provider path, when there is no subscriber, or after a failed file save was
            // logged.
            return false;
        }

        /// <summary>
        /// Checks to see if we need to back up the original cross ref file. These will need haver the words Original in their name and the directory won't have the same files.
        /// </summary>
        /// <param name="fileName"></param>
        private static void BackupCrossRefFile(string fileName)
        {
            // Any failure is logged and rethrown, so SmackLibrary stops before loading the file or
            // raising the event.
            try
            {
                // The live file is read first so its pairs can be copied. A missing file gives an
                // empty dictionary and so an empty backup.
                Dictionary<string, string> currentSavedPvIds = LoadCrossRefFiles(fileName);
                // The directory part keeps its trailing backslash. A path with no backslash gives
                // an empty string, which is logged as an error below.
                string directoryToCheck = fileName.Substring(0, fileName.LastIndexOf('\\') + 1);

                if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Checking crossref directory: " + directoryToCheck); }

                if (directoryToCheck.Length > 0)
                {
                    //Check to see if the current CrossRefFiles have the word Original in them. If they don't, back up the originals.
                    //Dem Sch
                    if (directoryToCheck.Contains("DemSch"))
                    {
                        DirectoryInfo demSchDirectory = new DirectoryInfo(directoryToCheck);
                        FileInfo[] testFiles = demSchDirectory.GetFiles("*.txt");

                        if (testFiles.Length > 0)
                        {
                            foreach (FileInfo fi in testFiles)
                            {
                                // The comparison ignores case. If a backup already exists the
                                // method returns, so the first backup is never overwritten.
                                if (fi.Name.ToLower().Trim() == "demsch_pvid_original.txt")
                                {
                                    return;
                                }
                            }
                        }

                        FileInfo originalFile = new FileInfo(directoryToCheck + "\\DemSch_Pvid_Original.txt");
                        using (StreamWriter originalWriter = originalFile.CreateText())
                        {
                            if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing " + originalFile + " now."); }

                            foreach (KeyValuePair<string, string> kvp in currentSavedPvIds)
                            {
                                // Trimmed key and value are joined by " | ", the same layout
                                // UpdateCrossRefFiles writes, so LoadCrossRefFiles can read the
                                // backup back.
                                originalWriter.WriteLine(kvp.Key.Trim() + " | " + kvp.Value.Trim());
                            }
                            originalWriter.Close();
                        }
                    }
                    //Bill Code
                    else if (directoryToCheck.Contains("BillCode"))
                    {
                        DirectoryInfo billCodeDirectory = new DirectoryInfo(directoryToCheck);
                        FileInfo[] testFiles = billCodeDirectory.GetFiles("*.txt");

                        if (testFiles.Length > 0)
                        {
                            foreach (FileInfo fi in testFiles)
                            {
                                // Same rule as for DemSch: an existing Original file ends the
                                // method without writing.
                                if (fi.Name.ToLower().Trim() == "billcode_pvid_original.txt")
                                {
                                    return;
                                }
                            }
                        }

                        FileInfo originalFile = new FileInfo(directoryToCheck + "\\BillCode_Pvid_Original.txt");
                        using (StreamWriter originalWriter = originalFile.CreateText())
                        {
                            if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing " + originalFile + " now."); }

                            foreach (KeyValuePair<string, string> kvp in currentSavedPvIds)
                            {
                                // The content is whatever fileName held, which is the BillCode
                                // .ref when called with GetBillCodeLocation.
                                originalWriter.WriteLine(kvp.Key.Trim() + " | " + kvp.Value.Trim());
                            }
                            originalWriter.Close();
                        }
                    }
                }
                else
                {
                    BelriBexLogging.WriteErrorLogFile("Error backing up crossref files.");
                }
            }
            catch (Exception e)
            {
                BelriBexLogging.WriteErrorLogFile("Error backing up crossref files. " + e.Message + e.StackTrace);
                throw;
            }

        }

        /// <summary>
        /// Rewrites four files from the whole table on each call, so a row dropped from the table
        /// also disappears from the files. It returns true on success and logs and rethrows
        /// otherwise.
        /// </summary>
        private static bool UpdateCrossRefFiles(HL7SmackDataTable smackValues)
        {
            try
            {
                #region Determine location of both cross ref files

                string demSchCrossRefLocation = GetDemSchLocation();
                string billCodeCrossRefLocation = GetBillCodeLocation();

                #endregion Determine location of both cross ref files

                #region Output DemSch_Pvid.ref || DemSch_Map.txt files;

                if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Saving Cross ref files for practice partner client."); }

                if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing Cross ref to: " + demSchCrossRefLocation); }
                if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing Cross ref to:" + billCodeCrossRefLocation); }

                // Pre-creates an empty file when none exists. A creation failure is only logged
                // here. CreateText below then makes its own attempt, and an exception there goes
                // to the outer catch.
                if (!File.Exists(demSchCrossRefLocation))
                {
                    if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile(demSchCrossRefLocation + " file doesn't exist. Creating it now."); }
                    FileStream fs = null;
                    try
                    {
                        try
                        {
                            fs = File.Create(demSchCrossRefLocation);
                        }
                        catch (Exception e)
                        {
                            BelriBexLogging.WriteErrorLogFile("Error creating " + demSchCrossRefLocation + "  " + e.Message + e.StackTrace);
                        }
                    }
                    finally
                    {
                        // The stream from File.Create is closed so CreateText can open the same
                        // file afterward.
                        if (fs != null)
                        {
                            fs.Close();
                            fs = null;
                        }
                    }
                }

                FileInfo demSchCrossRefFile = new FileInfo(demSchCrossRefLocation);

                // CreateText truncates the file, so it ends up holding exactly the current rows.
                using (StreamWriter demSchWriter = demSchCrossRefFile.CreateText())
                {
                    if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing " + demSchCrossRefLocation + " now."); }

                    foreach (HL7SmackRow currentRow in smackValues.Rows)
                    {
                        // The .ref file pairs each EMR value with itself. For example, a row with
                        // EMR "SMI0" writes "SMI0 | SMI0"; the core value appears only in the map
                        // file.
                        demSchWriter.WriteLine(currentRow.EMRValue.Trim() + " | " + currentRow.EMRValue.Trim());
                    }
                    demSchWriter.Close();
                }

                // "DemSch_Pvid.ref" becomes "DemSch_Pvid_Map.txt". Replace acts on every ".ref" in
                // the path, not just the extension.
                FileInfo demSchCrossRefMapFile = new FileInfo(demSchCrossRefLocation.Replace(".ref", "_Map.txt"));
                using (StreamWriter demSchMapWriter = demSchCrossRefMapFile.CreateText())
                {
                    if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing " + demSchCrossRefMapFile.FullName + " now for support purposes."); }

                    foreach (HL7SmackRow currentRow in smackValues.Rows)
                    {
                        // The DemSch map lists the core value first, for example "SMITHJ | SMI0".
                        demSchMapWriter.WriteLine(currentRow.CoreValue.Trim() + " | " + currentRow.EMRValue.Trim());
                    }

                    demSchMapWriter.Close();
                }

                #endregion Output DemSch_Pvid.ref || DemSch_Map.txt files;

                #region Output BillCode_Pvid.ref || BillCode_Map.txt files;

                //Write the Bill Code Files
                if (!File.Exists(billCodeCrossRefLocation))
                {
                    if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile(billCodeCrossRefLocation + " file doesn't exist. Creating it now."); }
                    FileStream fs = null;
                    try
                    {
                        try
                        {
                            // Same pre-creation as for DemSch. A failure is logged and left to
                            // CreateText below.
                            fs = File.Create(billCodeCrossRefLocation);
                        }
                        catch (Exception e)
                        {
                            BelriBexLogging.WriteErrorLogFile("Error creating " + billCodeCrossRefLocation + "  " + e.Message + e.StackTrace);
                        }
                    }
                    finally
                    {
                        if (fs != null)
                        {
                            fs.Close();
                            fs = null;
                        }
                    }
                }

                FileInfo billCodeCrossRefFile = new FileInfo(billCodeCrossRefLocation);

                using (StreamWriter billCodeWriter = billCodeCrossRefFile.CreateText())
                {
                    if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing " + billCodeCrossRefLocation + " now."); }

                    foreach (HL7SmackRow currentRow in smackValues.Rows)
                    {
                        // Same EMR-to-itself layout as the DemSch .ref file.
                        billCodeWriter.WriteLine(currentRow.EMRValue.Trim() + " | " + currentRow.EMRValue.Trim());
                    }
                    billCodeWriter.Close();
                }

                FileInfo billCodeCrossRefMapFile = new FileInfo(billCodeCrossRefLocation.Replace(".ref", "_Map.txt"));
                using (StreamWriter billCodeMapWriter = billCodeCrossRefMapFile.CreateText())
                {
                    if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Writing " + billCodeCrossRefMapFile.FullName + " now for support purposes."); }

                    foreach (HL7SmackRow currentRow in smackValues.Rows)
                    {
                        // The BillCode map reverses the DemSch map order, putting EMR first, for
                        // example "SMI0 | SMITHJ".
                        billCodeMapWriter.WriteLine(currentRow.EMRValue.Trim() + " | " + currentRow.CoreValue.Trim());
                    }

                    billCodeMapWriter.Close();
                }
                #endregion Output BillCode_Pvid.ref || BillCode_Map.txt files;

                return true;
            }
            #region Error Catching
            catch (Exception e)
            {
                BelriBexLogging.WriteErrorLogFile("Error writing cross ref files: " + e.Message + e.StackTrace);
                throw;
            }
            #endregion Error Catching
        }

        /// <summary>
        /// Returns the BillCodeCrossRefLocation from the app.config file
        /// </summary>
        /// <returns></returns>
        private static string GetBillCodeLocation()
        {
            // A configured path wins when it is non-null and non-empty, and it is trimmed, so a
            // whitespace-only setting returns an empty string. Null and empty settings give the
            // same built default. The PPServerDirectory value is joined with no separator added:
            // "PP\" gives "PP\Interface\Medisoft\Snd\BillCode\CrossRef\BillCode_Pvid.ref" when
            // CoreProduct does not match.
            string billCodeCrossRefLocation = "";

            if (ApplicationSettings.appSettings().BillCodeCrossRefLocation != null)
            {
                if (ApplicationSettings.appSettings().BillCodeCrossRefLocation.Length > 0)
                {
                    return ApplicationSettings.appSettings().BillCodeCrossRefLocation.Trim();
                }
                else
                {
                    // The Welnenix folder is chosen only when the upper-cased CoreProduct equals
                    // Resource.Welnenix; any other value uses the Medisoft folder.
                    if (ApplicationSettings.appSettings().CoreProduct.ToUpper() == Resource.Welnenix)
                    {
                        billCodeCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Welnenix\\Snd\\BillCode\\CrossRef\\BillCode_Pvid.ref";
                    }
                    else
                    {
                        billCodeCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Medisoft\\Snd\\BillCode\\CrossRef\\BillCode_Pvid.ref";
                    }

                    return billCodeCrossRefLocation;
                }
            }
            else
            {
                // The null setting builds the same default as the empty setting above, under the
                // Snd folder.
                if (ApplicationSettings.appSettings().CoreProduct.ToUpper() == Resource.Welnenix)
                {
                    billCodeCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Welnenix\\Snd\\BillCode\\CrossRef\\BillCode_Pvid.ref";
                }
                else
                {
                    billCodeCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Medisoft\\Snd\\BillCode\\CrossRef\\BillCode_Pvid.ref";
                }

                return billCodeCrossRefLocation;
            }
        }

        /// <summary>
        /// Returns the DemSchCrossRefLocation from the app.config file
        /// </summary>
        /// <returns></returns>
        private static string GetDemSchLocation()
        {
            // Same rules as GetBillCodeLocation, but the default sits under the Rcv\DemSch folder
            // and ends in DemSch_Pvid.ref.
            string demSchCrossRefLocation = "";

            if (ApplicationSettings.appSettings().DemSchCrossRefLocation != null)
            {
                if (ApplicationSettings.appSettings().DemSchCrossRefLocation.Length > 0)
                {
                    return ApplicationSettings.appSettings().DemSchCrossRefLocation.Trim();
                }
                else
                {
                    if (ApplicationSettings.appSettings().CoreProduct.ToUpper() == Resource.Welnenix)
                    {
                        demSchCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Welnenix\\Rcv\\DemSch\\CrossRef\\DemSch_Pvid.ref";
                    }
                    else
                    {
                        demSchCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Medisoft\\Rcv\\DemSch\\CrossRef\\DemSch_Pvid.ref";
                    }

                    return demSchCrossRefLocation;
                }
            }
            else
            {
                if (ApplicationSettings.appSettings().CoreProduct.ToUpper() == Resource.Welnenix)
                {
                    demSchCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Welnenix\\Rcv\\DemSch\\CrossRef\\DemSch_Pvid.ref";
                }
                else
                {
                    demSchCrossRefLocation = ApplicationSettings.appSettings().PPServerDirectory + "Interface\\Medisoft\\Rcv\\DemSch\\CrossRef\\DemSch_Pvid.ref";
                }

                return demSchCrossRefLocation;
            }
        }

        /// <summary>
        /// Loads cross ref files into a dictionary and returns.
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns>Dictionary of PV1 Lookup values</returns>
        private static Dictionary<string, string> LoadCrossRefFiles(string fileName)
        {
            // Stays null until the file is open, so the IndexOutOfRange handler can tell whether
            // anything was read.
            Dictionary<string, string> smackedValues = null;

            if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Loading DemSch cross ref file at: " + fileName); }

            StreamReader sr = null;
            try
            {
                try
                {
                    sr = File.OpenText(fileName);
                    string input = null;

                    smackedValues = new Dictionary<string, string>();
                    //Read each Pvid
                    while ((input = sr.ReadLine()) != null)
                    {
                        // The split on '|' does no trimming, so "SMI0 | SMITHJ" gives the key
                        // "SMI0 " and the value " SMITHJ". Pieces after the second are ignored.
                        string[] smackedResource = input.Split('|');

                        if (smackedResource.Length > 1)
                        {
                            // For duplicate keys the first line wins, and later ones are dropped
                            // silently.
                            if (!smackedValues.ContainsKey(smackedResource[0]))
                            {
                                smackedValues.Add(smackedResource[0], smackedResource[1]);
                            }
                        }
                        else
                        {
                            // Lines without a '|', including blank ones, are skipped and only
                            // logged.
                            if (ApplicationSettings.appSettings().LogEvents) { BelriBexLogging.WriteEventLogFile("Failed to get value from cross ref file. Line read: " + input); }
                        }

                    }

                    if (ApplicationSettings.appSettings().LogEvents)
                    {
                        BelriBexLogging.WriteEventLogFile("Found the following values in cross ref file: " + fileName);

                        foreach (KeyValuePair<string, string> kvp in smackedValues)
                        {
                            BelriBexLogging.WriteEventLogFile(kvp.Key + " | " + kvp.Value);
                        }
                    }


                    return smackedValues;
                }
                catch (FileNotFoundException fe)
                {
                    // A missing file or folder is not an error. An empty dictionary is returned so
                    // the first run starts with no pairs, and nothing is created here.
                    BelriBexLogging.WriteEventLogFile("cross ref file not found at: " + fileName + " " + fe.Message + fe.StackTrace);
                    BelriBexLogging.WriteEventLogFile("Creating cross ref file.");
                    return new Dictionary<string, string>();
                }
                catch (DirectoryNotFoundException de)
                {
                    BelriBexLogging.WriteEventLogFile("cross ref directory not found at: " + fileName + " " + de.Message + de.StackTrace);
                    BelriBexLogging.WriteEventLogFile("Creating cross ref directory and file.");
                    return new Dictionary<string, string>();
                }
                catch (IndexOutOfRangeException ie)
                {
                    // The pairs read so far are logged, then discarded in favour of an empty
                    // dictionary.
                    BelriBexLogging.WriteErrorLogFile("cross ref file had some invalid data. " + ie.Message + ie.StackTrace + Environment.NewLine + " Contents: ");
                    try
                    {
                        if (smackedValues != null)
                        {
                            if (smackedValues.Count > 0)
                            {
                                foreach (KeyValuePair<string, string> kvp in smackedValues)
                                {
                                    BelriBexLogging.WriteErrorLogFile(kvp.Key + " | " + kvp.Value);
                                }
                            }
                        }
                    }
                    catch (Exception) { }


                    return new Dictionary<string, string>();
                }
                catch (Exception e)
                {
                    BelriBexLogging.WriteErrorLogFile("Error loading CrossRef file at: " + fileName + " " + e.Message + e.StackTrace);
                    // Null is the signal SmackLibrary turns into a BelriBexError;
                    // BackupCrossRefFile does not check it and would throw when enumerating.
                    return null;
                }
            }
            finally
            {
                // The reader is closed on every path, including the returns from the catch blocks.
                if (sr != null)
                {
                    sr.Close();
                    sr = null;
                }
            }
        }

        /// <summary>
        /// Smacks provider Id for Medisoft/Core product.
        /// </summary>
        /// <param name="valueToSmack"></param>
        /// <param name="practicePartnerSize"></param>
        /// <returns>True when a new value was created for the provider Id; the changed PV1.Id is returned in valueToSmack.</returns>
        private static bool CreatedNewSmackValue(ref string valueToSmack, bool needToSaveSmackedValue, int practicePartnerSize, HL7SmackDataTable smackValues, bool fromEMRtoPM)
        {
            // Kept so originalCoreValue can be reset after each digit attempt;
            // HasProviderIdBeenSmacked may clear it.
            string originalProviderID = valueToSmack;
            // The parameter is by value, so this does not reach the caller. Running out of digit
            // attempts returns this false.
            needToSaveSmackedValue = false;

            //Gets the part of the string to use for the provider code.
            string stringToSave = "";
            // With a limit of 4, "SMITHJ" becomes "SMIT", and "ABC" stays as it is.
            if (valueToSmack.Length < practicePartnerSize)
            {
                stringToSave = valueToSmack;
            }
            else
            {
                stringToSave = valueToSmack.Substring(0, practicePartnerSize);
            }
            valueToSmack = stringToSave;

            //Replace last character with a digit.
            string originalCoreValue = originalProviderID;
            // On each pass HasProviderIdBeenSmacked checks the current candidate. False means the
            // candidate is free, so it returns true with that new code. True with
            // originalCoreValue still set means valueToSmack now holds this provider's existing
            // code, so it returns false. True with originalCoreValue cleared means another
            // provider owns the code, so the last character becomes digit i and is checked on the
            // next pass. Example with a limit of 4, "SMITHJ" and a row "SMIT"/"SMITHA": "SMIT" is
            // owned, "SMI0" is free, and the method returns true.
            for (int i = 0; i <= 9; i++)
            {
                if (HasProviderIdBeenSmacked(smackValues, ref valueToSmack, practicePartnerSize, ref originalCoreValue, fromEMRtoPM))
                {
                    if (originalCoreValue.Length > 0)
                    {
                        return false;
                    }
                    // Keeps the first practicePartnerSize - 1 characters of the current candidate,
                    // which must be at least that long, and appends the digit.
                    stringToSave = valueToSmack.Substring(0, practicePartnerSize - 1);
                    valueToSmack = stringToSave + i.ToString();

                    //Reset the originalCoreValue because it's not true yet.
                    originalCoreValue = originalProviderID;
                }
                else
                {
                    return true;
                }
            }

            return needToSaveSmackedValue;
        }

        /// <summary>
        /// Scans rows in table order, and the first row that matches either test decides. It
        /// returns true and may rewrite valuetToTest to a mapped code or clear originalCoreValue to
        /// mark the candidate as owned by another provider.
        /// </summary>
        private static bool HasProviderIdBeenSmacked(HL7SmackDataTable smackValues, ref string valuetToTest, int practicePartnerSize, ref string originalCoreValue, bool fromEMRtoPM)
        {
            if (smackValues != null)
            {
                if (smackValues.Rows.Count > 0)
                {
                    foreach (HL7SmackRow smackRow in smackValues.Rows)
                    {
                        // EMR values are trimmed before comparing, but the candidate is not.
                        if (smackRow.EMRValue.Trim() == valuetToTest)
                        {
                            // In the EMR-to-PM direction, a matching EMR code translates straight
                            // to the row's core value, whatever originalCoreValue holds.
                            if (fromEMRtoPM)
                            {
                                valuetToTest = smackRow.CoreValue.Trim();
                                return true;
                            }
                            else
                            {
                                // The same row already pairs this provider with the code, so it is
                                // reused.
                                if (smackRow.CoreValue.Trim() == originalCoreValue)
                                {
                                    valuetToTest = smackRow.EMRValue.Trim();
                                    return true;
                                }
                                else
                                {
                                    // Clearing the value tells CreatedNewSmackValue that the code
                                    // belongs to a different core value and a digit must be tried.
                                    originalCoreValue = "";
                                    return true;
                                }
                            }
                        }
                        else
                        {
                            // A row maps this provider to a different EMR code, and that code is
                            // reused. With a row "SMI0"/"SMITHJ" and no earlier row for "SMIT",
                            // "SMITHJ" maps to "SMI0".
                            if (smackRow.CoreValue.Trim() == originalCoreValue)
                            {
                                valuetToTest = smackRow.EMRValue.Trim();
                                return true;
                            }
                        }
                    }
                }
            }

            // A null or empty table, or no matching row, means the candidate is free.
            return false;
        }

        public static void SubscribeUpdateSmackTableEvent(UpdateSmackTableDelegate eventHandler)
        {
            // Adds a handler to the static event, which stays attached until
            // UnSubscribeUpdateSmackTableEvent removes it.
            UpdateSmackTable += eventHandler;
        }
        public static void UnSubscribeUpdateSmackTableEvent(UpdateSmackTableDelegate eventHandler)
        {
            UpdateSmackTable -= eventHandler;
        }
    }

    /// <summary>
    /// Carries the pairs SmackLibrary wants added and the library they belong to. On the provider
    /// path that is first the whole DemSch file, then one original-to-new pair.
    /// </summary>
    public class UpdateSmackTableEventArgs : EventArgs
    {
        private eLibraries library;
        public eLibraries Library
        {
            get { return library; }
            set { library = value; }
        }

        /// <summary>
        /// Keys are original ids and values are EMR codes. The file pairs are passed untrimmed as
        /// LoadCrossRefFiles split them.
        /// </summary>
        Dictionary<string, string> valuesToAdd;
        public Dictionary<string, string> ValuesToAdd
        {
            get
            {
                return valuesToAdd;
            }
            set
            {
                valuesToAdd = value;
            }
        }

        public UpdateSmackTableEventArgs(Dictionary<string, string> valuesToAdd, eLibraries library)
        {
            ValuesToAdd = valuesToAdd;
            Library = library;
        }
    }
}
