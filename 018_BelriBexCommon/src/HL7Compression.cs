using System;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace BelriBex.Common
{
    /// <summary>
    /// Compresses HL7 message text for storage (HL7MessageData): UTF-8, GZip, then Base64.
    /// </summary>
    public static class HL7Compression
    {
        public static string Compress(string text)
        {
            if (string.IsNullOrEmpty(text))
                return string.Empty;
            byte[] data = Encoding.UTF8.GetBytes(text);
            using (MemoryStream output = new MemoryStream())
            {
                using (GZipStream zip = new GZipStream(output, CompressionMode.Compress))
                    zip.Write(data, 0, data.Length);
                return Convert.ToBase64String(output.ToArray());
            }
        }

        public static string Decompress(string compressed)
        {
            if (string.IsNullOrEmpty(compressed))
                return string.Empty;
            using (GZipStream zip = new GZipStream(new MemoryStream(Convert.FromBase64String(compressed)), CompressionMode.Decompress))
            using (StreamReader reader = new StreamReader(zip, Encoding.UTF8))
                return reader.ReadToEnd();
        }
    }
}
