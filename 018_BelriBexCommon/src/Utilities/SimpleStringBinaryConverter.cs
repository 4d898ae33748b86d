using System.Text;

namespace BelriBex.Common.Utilities
{
    /// <summary>
    /// Converts between strings and bytes: GetString/GetBytes one byte per character (the ANSI
    /// buffers of the native login component), GetCharString/GetCharBytes two bytes per character.
    /// </summary>
    public static class SimpleStringBinaryConverter
    {
        public static string GetString(byte[] bytes)
        {
            StringBuilder text = new StringBuilder(bytes.Length);
            foreach (byte b in bytes)
                text.Append((char)b);
            return text.ToString();
        }

        public static byte[] GetBytes(string text)
        {
            byte[] bytes = new byte[text.Length];
            for (int i = 0; i < text.Length; i++)
                bytes[i] = (byte)text[i];
            return bytes;
        }

        public static byte[] GetCharBytes(string text)
        {
            return Encoding.Unicode.GetBytes(text);
        }

        public static string GetCharString(byte[] bytes)
        {
            return Encoding.Unicode.GetString(bytes);
        }

        /// <summary>
        /// Binds a text to an assembly: each character is offset by the matching character of the
        /// assembly name, so that the same text gives a different result in each assembly.
        /// </summary>
        public static string GetString(string text, string assemblyName)
        {
            StringBuilder bound = new StringBuilder(text.Length);
            for (int i = 0; i < text.Length; i++)
                bound.Append((char)((text[i] + assemblyName[i % assemblyName.Length]) & 0xFFFF));
            return bound.ToString();
        }
    }
}
