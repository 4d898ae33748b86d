namespace BelriBex.Common.Utilities
{
    /// <summary>
    /// The binary cipher of the BelriBex tools: each byte is combined with the next value of the
    /// family's 16-bit generator (the one ObreNixCryptography uses), and the result is written with
    /// BinaryEncoder. Combining twice gives the input back, so encrypting also reads what the same
    /// cipher wrote.
    /// </summary>
    public static class DataEncryption
    {
        private const int Seed = 32767;
        private const int Multiplier = 17405;
        private const int Increment = 196;

        public static string EncryptBinary(byte[] data)
        {
            return BinaryEncoder.BinaryToString(Combine(data));
        }

        public static byte[] DecryptBinary(string encrypted)
        {
            return Combine(BinaryEncoder.StringToBinary(encrypted));
        }

        public static string EncryptString(string text)
        {
            return EncryptBinary(SimpleStringBinaryConverter.GetCharBytes(text));
        }

        public static string DecryptString(string encrypted)
        {
            return SimpleStringBinaryConverter.GetCharString(DecryptBinary(encrypted));
        }

        private static byte[] Combine(byte[] data)
        {
            byte[] result = new byte[data.Length];
            int state = Seed;
            for (int i = 0; i < data.Length; i++)
            {
                state = (state * Multiplier + Increment) & 0xFFFF;
                result[i] = (byte)(data[i] ^ (state >> 8));
            }
            return result;
        }
    }
}
