// CLibrary.DecryptForWelnenixDatabase, missing from the tree, used by 005's Login (the password of
// the practice-management program's system user, WelnenixSystem.WelnenixUserPwd). The decoding of
// that column is 018's BelriBex.Common.WelnenixDecrypt.Decrypt; this hands on to it.
namespace CLibrary
{
    public static class DecryptForWelnenixDatabase
    {
        /// <summary>The text of the stored bytes (the array is decoded in place).</summary>
        public static string Decrypt(byte[] source)
        {
            return BelriBex.Common.WelnenixDecrypt.Decrypt(source);
        }
    }
}
