/*
 * Decrypts text with one or two passes of EDIDecryption, depending on the cryptography style. In
 * double-pass mode, the second pass uses a numeric key taken from an encrypted key string. Each
 * change to the key string or to the style calls SetCryptographyKey, so CryptographyKey always
 * matches the current pair. The key string is decoded by two unkeyed passes and parsed as an int.
 * NoEncryptionKeyUsed (-1) stands for single-pass mode or an empty key string. Encrypt always
 * throws InvalidOperationException.
 */
using BelriBex.Common.Utilities;

namespace BelriBex.Common.Cryptography.Text
{
    public class ObreNixTextCryptographyStrategy : ITextCryptographyStrategy
    {
        /// <summary>
        /// Chooses one or two passes in Decrypt, and decides whether a key is taken from the key
        /// string.
        /// </summary>
        CryptographyStyle _cryptographyStyle;
        /// <summary>
        /// Holds the decoded key, or -1 when none is used; only SetCryptographyKey writes it.
        /// </summary>
        int _cryptographyKey;
        string _encryptedCryptographyKey;

        /// <summary>
        /// Uses an empty key string and single-pass mode, so the key becomes -1.
        /// </summary>
        public ObreNixTextCryptographyStrategy() : this(string.Empty, CryptographyStyle.SinglePassEncryption)
        {
        }

        /// <summary>
        /// Uses double-pass mode and decodes the key at once, so a key string that doesn't parse as
        /// an int throws FormatException from here.
        /// </summary>
        public ObreNixTextCryptographyStrategy(string encryptedKey) : this(encryptedKey, CryptographyStyle.DoublePassEncryption)
        {
        }

        /// <summary>
        /// Both fields are assigned before SetCryptographyKey runs, because it reads both.
        /// </summary>
        ObreNixTextCryptographyStrategy(string encryptedKey, CryptographyStyle cryptographyStyle)
        {
            _cryptographyStyle = cryptographyStyle;
            _encryptedCryptographyKey = encryptedKey;
            SetCryptographyKey();
        }

        /// <summary>
        /// An instance field set by its initializer, which runs before any constructor body, so it
        /// is ready when SetCryptographyKey uses it.
        /// </summary>
        public readonly int NoEncryptionKeyUsed = -1;

        public int CryptographyKey 
        { 
            get { return _cryptographyKey; } 
        }

        public string EncryptedCryptographyKey
        {
            get { return _encryptedCryptographyKey; }
            // Re-decodes the key on every set, so an invalid string throws here and leaves the old
            // key in place.
            set
            {
                _encryptedCryptographyKey = value;
                SetCryptographyKey();
            }
        }

        public CryptographyStyle CryptographyStyle
        {
            get 
            { 
                return _cryptographyStyle; 
            }
            // Switching to double-pass with a non-empty key string decodes that string now;
            // switching to single-pass resets the key to -1.
            set
            {
                _cryptographyStyle = value;
                SetCryptographyKey();
            }
        }

        public string Encrypt(string decryptedText)
        {
            throw new System.InvalidOperationException("The method or operation is not implemented.");
        }

        /// <summary>
        /// Double-pass runs a plain pass and then a keyed pass; single-pass runs one plain pass.
        /// </summary>
        public string Decrypt(string encryptedText)
        {
            string result = string.Empty;

            if (_cryptographyStyle == CryptographyStyle.DoublePassEncryption)
            {
                result = DoublePassDecryption(encryptedText);
            }
            else
            {
                result = SinglePassDecryption(encryptedText);
            }

            return result;
        }

        /// <summary>
        /// Uses two unkeyed passes, because the key isn't known yet. A FormatException from
        /// int.Parse is wrapped with the message "Encryption key was invalid"; other exceptions,
        /// such as OverflowException, pass through unchanged.
        /// </summary>
        private int DecryptKey(string encryptedKey)
        {
            string decryptedKey = string.Empty;
            int result = 0; 

            try
            {
                decryptedKey = DoublePassDecryption(encryptedKey, false);
                result = int.Parse(decryptedKey);
            }
            catch (System.FormatException exception)
            {   //thrown when string was not in proper format
                throw new System.FormatException("Encryption key was invalid", exception);
            }

            return result;
        }

        /// <summary>
        /// Returns true only in double-pass mode with a non-empty key string; single-pass mode
        /// always returns false. A null key string throws NullReferenceException at the Equals
        /// call.
        /// </summary>
        private bool UseEncryptionKey(string encryptionKey, CryptographyStyle cryptographyStyle)
        {
            bool result = false; 
            bool useEncryptionKey = !encryptionKey.Equals(string.Empty);
            bool encryptFileName = cryptographyStyle == CryptographyStyle.DoublePassEncryption;

            if (encryptFileName)  //encryption key is stored in first encryted pass
            {
                result = useEncryptionKey;
            }

            return result;
        }

        private void SetCryptographyKey()
        {
            bool useEncryptionKey = UseEncryptionKey
                (_encryptedCryptographyKey, _cryptographyStyle);

            if (useEncryptionKey)
            {
                _cryptographyKey = DecryptKey(_encryptedCryptographyKey);
            }
            else
            {
                _cryptographyKey = NoEncryptionKeyUsed;
            }
        }

        private string DoublePassDecryption(string encryptedText)
        {
            return DoublePassDecryption(encryptedText, true);
        }

        /// <summary>
        /// With the flag true, the keyed second pass uses the current _cryptographyKey, which is -1
        /// if the key string was empty.
        /// </summary>
        private string DoublePassDecryption
            (string encryptedText, bool useKeyOnSecondPass)
        {
            string result = string.Empty;

            if (useKeyOnSecondPass)
            {
                result = EDIDecryption.Decrypt_Text_With_Key
                    (SinglePassDecryption(encryptedText), 
                    _cryptographyKey);
            }
            else
            {
                result = SinglePassDecryption(
                    SinglePassDecryption(encryptedText));
            }

            return result;
        }

        private string SinglePassDecryption(string encryptedText)
        {
            string result = EDIDecryption.Decrypt_Text(encryptedText);
            return result;
        }
    }
}
