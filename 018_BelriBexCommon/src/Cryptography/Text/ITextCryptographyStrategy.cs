/*
 * A pluggable strategy that pairs a string Encrypt with its matching Decrypt.
 */
namespace BelriBex.Common.Cryptography.Text
{
    public interface ITextCryptographyStrategy
    {
        string Encrypt(string decryptedString);
        string Decrypt(string encryptedString);
    }
}
