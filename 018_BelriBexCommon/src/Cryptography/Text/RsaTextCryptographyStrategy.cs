/*
 * Implements ITextCryptographyStrategy by handing each string unchanged to the static
 * RsaCryptography helpers, so this class keeps no state or keys of its own.
 */
namespace BelriBex.Common.Cryptography.Text
{
    public class RsaTextCryptographyStrategy : ITextCryptographyStrategy
    {
        public string Encrypt(string decryptedText)
        {
            var encryptedText = RsaCryptography.EncryptString(decryptedText);
            return encryptedText;
        }

        public string Decrypt(string encryptedText)
        {
            var decryptedText = RsaCryptography.DecryptString(encryptedText);
            return decryptedText;
        }
    }
}
