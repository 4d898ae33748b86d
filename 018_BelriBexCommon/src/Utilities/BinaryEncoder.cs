using System;
using System.Text;

namespace BelriBex.Common.Utilities
{
    /// <summary>
    /// Writes bytes as printable text, two upper-case hexadecimal digits per byte, and reads them back.
    /// </summary>
    public static class BinaryEncoder
    {
        public static string BinaryToString(byte[] bytes)
        {
            StringBuilder text = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
                text.Append(b.ToString("X2"));
            return text.ToString();
        }

        public static byte[] StringToBinary(string text)
        {
            return StringToBinary(text, true);
        }

        /// <summary>
        /// With throwOnError false, a text that is not hexadecimal gives an empty array.
        /// </summary>
        public static byte[] StringToBinary(string text, bool throwOnError)
        {
            try
            {
                if (text.Length % 2 != 0)
                    throw new FormatException("Binary text has an odd number of digits: " + text);
                byte[] bytes = new byte[text.Length / 2];
                for (int i = 0; i < bytes.Length; i++)
                    bytes[i] = Convert.ToByte(text.Substring(i * 2, 2), 16);
                return bytes;
            }
            catch (FormatException)
            {
                if (throwOnError)
                    throw;
                return new byte[0];
            }
        }
    }
}
