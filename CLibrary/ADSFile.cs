// CLibrary.ADSFile, missing from the tree, written from its users in 016 (Utilities.ReportFiles.vb and
// Utilities.AckAndStatusArchives.vb): a named text stream kept with a file. On Windows that is an NTFS alternate data
// stream ("file:name"); Linux file systems have none, so the stream lives in a side-car file
// "file:name" beside the file.
using System.IO;
using System.Text;

namespace CLibrary
{
    public static class ADSFile
    {
        /// <summary>Writes text as the stream streamName of the file, replacing what was there.</summary>
        public static void Write(string text, string file, string streamName)
        {
            File.WriteAllText(StreamPath(file, streamName), text ?? "", Encoding.UTF8);
        }

        /// <summary>The stream streamName of the file; "" when the file has none.</summary>
        public static string Read(string file, string streamName)
        {
            string path = StreamPath(file, streamName);
            return File.Exists(path) ? File.ReadAllText(path, Encoding.UTF8) : "";
        }

        private static string StreamPath(string file, string streamName)
        {
            return file + ":" + streamName;
        }
    }
}
