/*
 * Builds numbered file and folder paths that don't exist yet by probing the disk, and searches a
 * folder tree for files by name. The generators turn '/' into '\' and count up from 1 until
 * File.Exists or Directory.Exists returns false; they create nothing on disk. GetLocationOfFile
 * recurses through subfolders and appends each match to the instance's FilesFound list. That list
 * is never cleared between calls, so repeated searches add up.
 */
using System;
using System.Text;
using System.IO;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using BelriBex.Common.Logging;

namespace BelriBex.Common.Utilities
{
    [ComVisible(false)]
	public class FileUtilities
	{
        /// <summary>
        /// Shared by all levels of the recursive search.
        /// </summary>
        private List<String> _filesFound;

        public List<String> FilesFound
        {
            get { return _filesFound; }
            set { _filesFound = value; }
        }

		public FileUtilities()
		{
            FilesFound = new List<string>();
		}

        /// <summary>
        /// For "C:/out", "Claim" and ".txt" this returns "C:\out\Claim 1.txt", or "Claim 2.txt" if
        /// that exists, and so on. The postfix is appended as given, so it must include its dot.
        /// </summary>
        public static String GenerateFileName(String FileDirectory, String FilePrefix, String FilePostfix)
		{
			StringBuilder BaseFileName = new StringBuilder();
			int i=0;
			string WorkFileDirectory = FileDirectory;
			
			WorkFileDirectory = WorkFileDirectory.Replace('/','\\');
			// A one-character or empty directory gets no trailing backslash added; an empty one
			// yields a name without a directory part.
			if (WorkFileDirectory.Length>1 && WorkFileDirectory.Substring(WorkFileDirectory.Length-1,1) != @"\")
				WorkFileDirectory = WorkFileDirectory + @"\";

			do 
			{
				i++;
				// Clears the builder so each attempt starts from scratch.
				BaseFileName.Length = 0;
				BaseFileName.Append(WorkFileDirectory);
				BaseFileName.Append(FilePrefix);
				BaseFileName.Append(' ');
				BaseFileName.Append(i.ToString());
				BaseFileName.Append(FilePostfix);
			}
			while(File.Exists(BaseFileName.ToString()));
			
			return BaseFileName.ToString();
		}

        public static String GenerateFolderName(String BaseFolder, String FolderPrefix)
		{
			return GenerateFolderName(BaseFolder, FolderPrefix, true);
		}

        /// <summary>
        /// For base "D:\work\Batch 3\" and prefix "Batch", the trailing backslash is dropped. The
        /// last part "Batch 3" matches prefix, space and a positive number, so the base becomes
        /// "D:\work" and the result is "D:\work\Batch 1" or the next free number. This keeps
        /// numbered folders from nesting inside each other.
        /// </summary>
        public static String GenerateFolderName(String BaseFolder, String FolderPrefix, bool CheckForFolderInBase)
		{
			StringBuilder BaseFolderName = new StringBuilder();
			string WorkFolderName = BaseFolder;
			int i=0;

			WorkFolderName = WorkFolderName.Replace('/','\\');
			if (WorkFolderName.Length>1 && WorkFolderName.Substring(WorkFolderName.Length-1,1) == @"\")
				WorkFolderName = WorkFolderName.Substring(0, WorkFolderName.Length-1);

			if (CheckForFolderInBase)
			{
				int PosBackslash = WorkFolderName.LastIndexOf('\\');
				if (PosBackslash >= 0)
				{
					String FolderName = WorkFolderName.Substring(PosBackslash + 1);

					// The name must be long enough for the prefix, a space and at least one digit.
					if (FolderName.Length >= FolderPrefix.Length+2)
					{
						// The prefix comparison ignores case.
						if (String.Compare(FolderName.Substring(0, FolderPrefix.Length), FolderPrefix, true) == 0 &&
							FolderName.Substring(FolderPrefix.Length, 1) == " ")
						{
							//WE have a match check if we have a good number for the folder
							try
							{
								// A non-numeric, zero or negative suffix leaves the base
								// unchanged; the parse exception is swallowed.
								if (Int32.Parse(FolderName.Substring(FolderPrefix.Length+1)) > 0)
								{
									WorkFolderName = WorkFolderName.Substring(0,PosBackslash);
								}
							}
							catch (Exception ex)
							{
                                ex.GetType();
								// Just eat this exception
							}
						}
					}
				}
			}

			do 
			{
				i++;
				BaseFolderName.Length = 0;
				BaseFolderName.Append(WorkFolderName);
				BaseFolderName.Append('\\');
				BaseFolderName.Append(FolderPrefix);
				BaseFolderName.Append(' ');
				BaseFolderName.Append(i.ToString());
			}
			while(Directory.Exists(BaseFolderName.ToString()));

			return BaseFolderName.ToString();
		}

        /// <summary>
        /// Recursive search of the subfolders of rootDirectory. Files directly in rootDirectory
        /// itself are never checked. IO errors are ignored and other system errors are logged, and
        /// an error on one subfolder skips only that subfolder.
        /// </summary>
        public void GetLocationOfFile(string rootDirectory, string fileName)
		{

            // Files directly in the root are not checked. Each subfolder's matches are added
            // before its own subfolders are searched, so the list is in depth-first order.
            try
            {
                string dir;
                string file;

                string[] directories = Directory.GetDirectories(rootDirectory);

                foreach (string directory in directories)
                {
                    dir = directory;
                    try
                    {
                        string[] files = Directory.GetFiles(dir,fileName);
                        foreach (string eFile in files)
                        {
                            file = eFile;
                            FilesFound.Add(file);
                        }

                        // The recursion stops at folders with no subfolders.
                        GetLocationOfFile(dir, fileName);
                    }
                    catch (IOException )
                    {
                    }
                    catch (SystemException ex)
                    {
                        BelriBexLogging.WriteErrorLogFile("Error finding file " + 
                            fileName + " in " + dir + ex.Message + ex.StackTrace);
                    }
                }

            }
            catch (IOException )
            {
            } 
            catch (SystemException ex)
            {
                BelriBexLogging.WriteErrorLogFile("Error finding file " + 
                    fileName + " in " + rootDirectory + ex.Message + ex.StackTrace);
            }
		}
	}
}
