using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;
using BelriBex.Common.Utilities;

namespace BelriBex.Common.Cryptography
{
    [ProgId("BelriBex.Common.Cryptography.ObreNixCryptography")]
    [Guid("26A40DE1-E991-4190-9952-A35EE844F5CF")][ClassInterface(ClassInterfaceType.None)]
    public class ObreNixCryptography : BelriBexComBase, IObreNixCryptography
    {
        #region "Declarations"

        private const string KeyEncryptionString = @"7:i#t~<Tm*I{cC1-+AygowsP}Zeb,WRp5^k?>QzV_BMF4u3!XH;/)=(8dhEUnD.OJ6%0@G2&rNfqSv\ja[LxYK$]l9";

        //concatenation of 0-9 and Alpha-numerics A-Z 
        private const string ValidCodeCharacters = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";

        //concatenation of all valid symbols
        private const string ValidFilenameCharacters = "!#$%&'()-0123456789@ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz^_`{}~\u007Fƒ¡¢£¥ª°±²µ·º»¼½¿ÄÅÆÇÉÑÖÜß÷";
        
        //Concatenation of all valid symbols and text characters
        private const string ValidTextCharacters = "!#$%&()-0123456789@ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz^_`{}~\u007Fƒ¡¢£¥ª°±²µ·º»¼½¿ÄÅÆÇÉÑÖÜß÷ ;:\",.*/\\<>?|+=";
        private const int KeyStringLength = 5;
        private const int MaxExtraEncryptionCharacters = 7;
        private const int SplitKeyIndex = 4;
        private const int InvalidStringCharacters = 50;
        private const int EncryptionKeyBitMask = 0xF;
        private const int EncryptionKeyShift = 4;
        private const int EncryptionKeyMaxUnchangedCount = 10;
        private const int EncryptionKeySkipKeys = 5;
        private const int EncryptionKeySeed = 32767;
        private const int RandomNumberBitMask = 0xFFFF;
        private const int RandomNumberMultiplier = 17405;
        private const int RandomNumberExtraValue = 196;
        private const float RandomNumberDivisor = 65536.0F;
        private int _currentRandomNumber;
        private Random _randomNumGen;
        #endregion

        #region "Constructor and Destructor"

        public ObreNixCryptography()
            : base()
        {
            // A program that never set up a BelriBex product (the PMS back end decrypting its
            // start-up arguments) reads the shared Framework settings.
            if (ApplicationSettings.CurrentBelriBex == eBelriBexs.None)
                ApplicationSettings.CurrentBelriBex = eBelriBexs.Framework;
            if(ApplicationSettings.appSettings().ShowDebugMessages)
            {
                MessageBox.Show("Entering ObreNixCryptography constructor");
            }
            _randomNumGen = new Random();
            _currentRandomNumber = (_randomNumGen.Next()) & RandomNumberBitMask;
            if (ApplicationSettings.appSettings().ShowDebugMessages)
            {
                MessageBox.Show("Leaving ObreNixCryptography constructor");
            }
        }

        #endregion

        #region "Public Functions"

        #region "Text Encryption"


        public string DecryptText(string encryptedText)
        {
            return Decrypt(encryptedText, ObreNixTextEncryptionTypes.Text);
        }


        public string DecryptText(string encryptedText, int key)
        {
            return Decrypt(encryptedText, key, ObreNixTextEncryptionTypes.Text);
        }

        public string EncryptBinaryString(string decryptedText)
        {
            try
            {
                return DataEncryption.EncryptString(decryptedText);
            }
            catch (Exception ex)
            {
                throw new BelriBexError("Error Encrypting binary String", ex);
            }
        }

        public string DecryptBinaryString(string encryptedText)
        {
            try
            {
                return DataEncryption.DecryptString(encryptedText);
            }
            catch (Exception ex)
            {
                throw new BelriBexError("Error Decrypting Binary String", ex);
            }
        }


        public string EncryptText(string text, string key, string encryptionMode)
        {

            byte[] encryptedText = Encrypt(text, key, encryptionMode);

            return Convert.ToBase64String(encryptedText);
        }

        public string DecryptText(string text, string key, string encryptionMode)
        {
            string decryptedText = String.Empty;

            decryptedText = Decrypt(Convert.FromBase64String(text), key, encryptionMode);

            return decryptedText;
        }


        public string EncryptText(string text, int key)
        {
            return Encrypt(text, key, ObreNixTextEncryptionTypes.Text);
        }

        public string EncryptText(string text)
        {

            string s = Encrypt(text, ObreNixTextEncryptionTypes.Text);

            return s;
        }

        public string EncryptText(string text, bool EnsureUniqueKey, string assemblyname)
        {

            string s = Encrypt(text, ObreNixTextEncryptionTypes.Text);
            if (EnsureUniqueKey && !string.IsNullOrEmpty(assemblyname))
                s = SimpleStringBinaryConverter.GetString(s, assemblyname);

            return s;
        }

        public ReadOnlyCollection<string> EncryptText(ReadOnlyCollection<string> text)
        {

            List<string> encryptedText = new List<string>();
            foreach (string item in text)
            {
                encryptedText.Add(Encrypt(item, ObreNixTextEncryptionTypes.Text));
            }

            ReadOnlyCollection<string> encryptedTextCollection = new ReadOnlyCollection<string>(encryptedText);
            return encryptedTextCollection;
        }

        #endregion

        #endregion

        #region "Private Functions"

        private string Decrypt(string encryptedText, ObreNixTextEncryptionTypes encryptionType)
        {
            try
            {
                StringBuilder decryptedKey =new StringBuilder();

                int Key = GetEmbeddedKey(encryptedText);
                int encryptedTextLength = 0;
                
                if (Key != -1)
                {
                    encryptedTextLength = encryptedText.Length - 1 + 1;
                    if (encryptedTextLength >= KeyStringLength)
                    {
                        string encryptedMessage = encryptedText.Substring(SplitKeyIndex, encryptedTextLength - SplitKeyIndex - 1);
                        decryptedKey.Append(Decrypt(encryptedMessage, Key, encryptionType));
                    }
                }
                else
                {
                    //no valid key, return random characters
                    for (encryptedTextLength = 0; encryptedTextLength < InvalidStringCharacters; encryptedTextLength++)
                    {
                        int singleDecryptedKey = RandomNumber(ValidTextCharacters.Length);
                        decryptedKey.Append(ValidTextCharacters[singleDecryptedKey]);
                    }
                }
                
                return decryptedKey.ToString();
            }
            catch (Exception ex)
            {

                throw new BelriBexError("Error Decrypting string", ex);
            }
            
        }

        private string Decrypt(string encryptedText, int key, ObreNixTextEncryptionTypes encryptionType)
        {
            try
            {
                string encryptionCharacters;
                string encryptionCode = GenerateEncryptionCode(key, encryptionType);
                int extraEncryptionCharacters;
                int txtLength;
                int charLength;

                //save number ranfom number for the key used to encyrpt original text
                //as this will be needed when encrypting and decrypting specific values
                
                int currentRandomNum = _currentRandomNumber;
                _currentRandomNumber = key;

                switch (encryptionType)
                {
                    case ObreNixTextEncryptionTypes.Code:
                        encryptionCharacters = ValidCodeCharacters;
                        extraEncryptionCharacters = 0;
                        txtLength = encryptedText.Length;
                        charLength = 0;
                        break;
                    case ObreNixTextEncryptionTypes.Filename:
                        encryptionCharacters = ValidFilenameCharacters;
                        extraEncryptionCharacters = 0;
                        txtLength = encryptedText.Length;
                        charLength = 0;
                        break;
                    default:
                        encryptionCharacters = ValidTextCharacters;
                        extraEncryptionCharacters = RandomNumber(MaxExtraEncryptionCharacters+1);
                        txtLength = encryptedText.Length - extraEncryptionCharacters;

                        //we will begin to calculate extra  partway thru decrypted key
                        if(txtLength > 0)
                            charLength = (int)(Decimal.Truncate(InvalidStringCharacters * extraEncryptionCharacters / txtLength));
                        else
                            charLength = 0;
                        break;
                }

                int j = 0;
                int p;
                StringBuilder temp =new StringBuilder();


                bool filename = encryptionType == ObreNixTextEncryptionTypes.Filename;

                //while we are looking at the characters withing the original message up throught the
                //back portion of the message that is encrypted  with no extra encryption characters
                while (txtLength > 0)
                {
                    //before we reach the back  portion of the message we need to check
                    //for random updates of the random number generator
                    if (extraEncryptionCharacters > 0)
                    {
                            //range chance of adding extra encryption within  remaining text
                            if(charLength >= (RandomNumber(100) + 1)){
                                //an extra character was added at this position during encryption,
                                //consume its random number and skip it
                                RandomNumber(0);
                                j++;
                                extraEncryptionCharacters--;
                            }
                    }

                    //look up original message character in encryption code
                    p = encryptionCode.IndexOf(encryptedText[j]);

                    //if character is not found in list  encryptionCode
                    //add it to decrypted message as is
                        if (p < 0)
                        {
                            temp.Append(encryptedText[j]);
                        }
                        else
                        {
                            //subtract random number if needed - just like encryption key
                                p = p - RandomNumber(encryptionCharacters.Length) - 1;

                                while ((p < 0))
                                {
                                    p = p + encryptionCharacters.Length;
                                };
                            temp.Append(encryptionCharacters[p]);
                        }
                    
                    //if we are dealing with file names and we come across a path seperator 
                    //reset current random number to be the same (use same seed) as used in encryption
                    //of this file name string
                    if (filename && encryptedText[j] == '\\')
                    {
                        _currentRandomNumber = key;
                    }
                    
                    j ++;
                    //increment counters and loop again
                    txtLength --;
                }  
                //save current random number for future encryptions
                _currentRandomNumber = currentRandomNum;
                return temp.ToString();
            }
            catch (Exception ex)
            {

                throw new BelriBexError("Error decrypting string", ex);
            }
            
        }

        private int DecryptKey(string encryptedKey)
        {
            try
            {
                int i;
                int p;
                int encryptionKeyStringLength = KeyEncryptionString.Length;
                int temp = 0;
                i = 1;

                while (i < encryptedKey.Length)
                {
                    p = KeyEncryptionString.IndexOf(encryptedKey[i]);
                    int decryptedKey = p - KeyEncryptionString.IndexOf(encryptedKey[i-1]);

                    if (decryptedKey < 0)
                    {
                        decryptedKey += encryptionKeyStringLength;
                    }

                    if (decryptedKey == 16)
                    {
                        decryptedKey = 0;
                    }
                    temp = (temp << EncryptionKeyShift) + (decryptedKey & EncryptionKeyBitMask);
                    i ++;
                }

                int j = 0;
                i = 0;

                while (i < 4)
                {
                    j = j << 4 | (temp & 0xF);
                    temp >>= 4;
                    i ++;
                }

                return j;
            }
            catch (Exception ex)
            {

                throw new BelriBexError("Error decrypting key", ex);
            }
            
        }

        /// <summary>
        /// expecting key to be embedded in first 4 characters and last character of the encrypted string
        /// </summary>
        private int GetEmbeddedKey(string encryptedText)
        {
            int encryptedTextLength;
            int retVal = -1;
            encryptedTextLength = encryptedText.Length - 1 + 1;

            if (encryptedTextLength >= KeyStringLength)
            {
                string encryptedEmbeddedKey = encryptedText.Substring(0, SplitKeyIndex) + encryptedText.Substring(encryptedTextLength - 1);
                retVal = DecryptKey(encryptedEmbeddedKey);
            }

            return retVal;
        }

        private int GenerateEncryptionKey()
        {
            string encryptionCharacters;
            string key;
            int encryptionKey;
            int numUnchanged;
            bool isValid = false;
            do
            {
                int i = 0;
                while (i < EncryptionKeySkipKeys)
                {
                    //need to mix the seed
                    RandomNumber(EncryptionKeySeed);
                    i++;
                }
                encryptionKey = _currentRandomNumber;
                key = GenerateEncryptionCode(encryptionKey);

                //converting key into encryption
                encryptionCharacters = ValidTextCharacters;
                numUnchanged = 0;
                i = 0;
                while (i < key.Length)
                {
                    if (key[i] == encryptionCharacters[i])
                    {
                        numUnchanged ++;
                    }
                    i++;
                }
                isValid = numUnchanged < EncryptionKeyMaxUnchangedCount && encryptionKey != -1;
            }
            while (!(isValid));

            return encryptionKey;
        }

        private string Encrypt(string decryptedText, ObreNixTextEncryptionTypes encryptionType)
        {
            int key;
            string encryptedText = string.Empty;

            //order of the encryption codes changes for every encryption
            key = GenerateEncryptionKey();

            //get encrypted key that is part of input parameters as it will help in decryption
            encryptedText = EncryptKey(key);

            string encryptedKey = Encrypt(decryptedText, key, encryptionType);

            //joining /merging the encrypted key with encrypted text
            encryptedKey = encryptedText.Substring(0, SplitKeyIndex) + encryptedKey + encryptedText.Substring(SplitKeyIndex, encryptedText.Length - SplitKeyIndex);

            return encryptedKey;

        }

        private string Encrypt(string decryptedText, int key, ObreNixTextEncryptionTypes encryptionType)
        {
            try
            {
                string encryptionCharacters =  string.Empty;
                string encryptionCode = string.Empty;
                int p;
                int extraEncryptionCharacters;
                int charLength;

                StringBuilder encryptedText = new StringBuilder() ;

                //get encryption code
                encryptionCode = GenerateEncryptionCode(key);
                //save callers current random number
                //we are about to set the random number to use the key - but first we need to save the current
                //random number as it is likely being used to iterate through an array (i.e., rs.movenext())
                //we can restore the receipents current random number AT THE END of our function
                //this preserves the information that they had
                int currentRandomNum = _currentRandomNumber;
                _currentRandomNumber = key;
                encryptionCharacters = ValidTextCharacters;
                extraEncryptionCharacters = RandomNumber(MaxExtraEncryptionCharacters+1);
                
                //we will begin to add extra encryption characters  partway thru decrypted key
                if (decryptedText.Length > 0)
                {
                    charLength = InvalidStringCharacters * extraEncryptionCharacters / decryptedText.Length;
                }
                else
                {
                    charLength = 0;
                }

                if (decryptedText.Length > 0)
                {
                    for (int i = 0; i < decryptedText.Length; i++)
                    {
                        if (extraEncryptionCharacters > 0)
                        {
                            //randomly if adding an extra character, we need to find a position that is
                            //within the message randomly. we can't just always have this showing
                            //up at the beginning or end 
                            if (charLength >= (RandomNumber(100) + 1))
                            {
                                p = RandomNumber(encryptionCode.Length)+1;
                                if (!(p < encryptionCode.Length))
                                {
                                    p = encryptionCode.Length - 1;
                                }
                                encryptedText.Append(encryptionCode[p]);
                                extraEncryptionCharacters --;
                            }
                        }

                        p = encryptionCharacters.IndexOf(decryptedText[i]);
                        //if character is not found in valid encryption characters 
                        if ((p < 0))
                        {
                            encryptedText.Append(decryptedText[i]);
                        }
                        else
                        {
                            //add the random number to our index to get our encyrpted index/character
                            p = (p + RandomNumber(encryptionCode.Length) + 1) % encryptionCode.Length;
                            encryptedText.Append(encryptionCode[p]);
                        }
                    }
                }

                while (extraEncryptionCharacters > 0)
                {
                    p = RandomNumber(encryptionCode.Length)+1;
                    if (!(p < encryptionCode.Length))
                    {
                        p = encryptionCode.Length - 1;
                    }
                    encryptedText.Append(encryptionCode[p]);
                    extraEncryptionCharacters --;
                }    
                //restore receipents random number status
                _currentRandomNumber = currentRandomNum;
                return encryptedText.ToString();
            }
            catch (Exception ex)
            {

                throw new BelriBexError("Error Encrypting key", ex);
            }
            
        }

        /// <summary>
        /// converting key to have a single encrypted character in first position
        /// and 4 encrypted characters in next four positions
        /// </summary>
        private string EncryptKey(int decryptedKey)
        {
            int i;
            int p;
            int extraEncryptionCharacters;
            StringBuilder encryptedKey = new StringBuilder();
            
            extraEncryptionCharacters = KeyEncryptionString.Length;
            p = RandomNumber(extraEncryptionCharacters);
            encryptedKey.Append(KeyEncryptionString[p]);
            i = 0;
            while (i < 4)
            {
                int j = decryptedKey & EncryptionKeyBitMask;
                if (j == 0)
                {
                    j = 16;
                }

                decryptedKey >>= 4;

                p = (p + j) % extraEncryptionCharacters;
                encryptedKey.Append(KeyEncryptionString[p]);
                i ++;
            }

            return encryptedKey.ToString();
        }

        private int RandomNumber(int seed)
        {
            _currentRandomNumber = (((_currentRandomNumber * RandomNumberMultiplier) + RandomNumberExtraValue) & RandomNumberBitMask);
            float tempNumber2 = _currentRandomNumber / RandomNumberDivisor;

            int tempNumber3 = (int) (Decimal.Truncate((decimal)(float) (seed * tempNumber2)));

            return tempNumber3;
        }

        private string GenerateEncryptionCode(int seed)
        {
            return GenerateEncryptionCode(seed, ObreNixTextEncryptionTypes.Text);
        }

        private string GenerateEncryptionCode(int seed, ObreNixTextEncryptionTypes encryptionType)
        {
            try
            {
                StringBuilder encryptionCharacters = new StringBuilder();

                StringBuilder originalString = new StringBuilder();

                //original string, depends on what characters we need to encrypt
                switch (encryptionType)
                {
                    case ObreNixTextEncryptionTypes.Code:
                        originalString.Append(ValidCodeCharacters);
                        break;
                    case ObreNixTextEncryptionTypes.Filename:
                        originalString.Append(ValidFilenameCharacters);
                        break;
                    default:
                        originalString.Append(ValidTextCharacters);
                        break;
                }

                int index;

                //save callers current random number
                //we are about to set the random number to use the key - but first we need to save the current
                //random number as it is likely being used to iterate through an array (i.e., rs.movenext())
                //we can restore the receipents current random number AT THE END of our function
                //this preserves the information that they had
                int currentRandomNum = _currentRandomNumber;
                _currentRandomNumber = seed;

                while (originalString.Length > 0)
                {
                    index = RandomNumber(originalString.Length);
                    encryptionCharacters.Append(originalString[index]);
                    originalString.Remove(index,1);
                }

                //return callers random number
                _currentRandomNumber = currentRandomNum;

                return encryptionCharacters.ToString();
            }
            catch (Exception ex)
            {

                throw new BelriBexError("Error Generating Encryption code", ex);
            }
            
        }

        #region Text encryption functions

        private byte[] Encrypt(string text, string key, string encryptionMode)
        {
            SymmetricAlgorithm algObj = null;

            algObj = GetEncryptionProviderObject(encryptionMode);

            byte[] plainText = System.Text.Encoding.UTF8.GetBytes(text);

            MemoryStream memoryStream = new MemoryStream();
            algObj.Key = GetLegalKey(key, encryptionMode);
            algObj.IV = GetLegalVectorSize(key, encryptionMode);

            ICryptoTransform transform = algObj.CreateEncryptor();

            using (CryptoStream cryptoStream = new CryptoStream(memoryStream, transform, CryptoStreamMode.Write))
            {
                cryptoStream.Write(plainText, 0, plainText.Length);

                cryptoStream.FlushFinalBlock();

                cryptoStream.Close();

                return memoryStream.ToArray();
            }
        }

        private string Decrypt(byte[] ciphertext, string key, string encryptionMode)
        {
            SymmetricAlgorithm algObj = null;
            algObj = GetEncryptionProviderObject(encryptionMode);

            MemoryStream memoryStream = new MemoryStream(ciphertext, 0, ciphertext.Length);
            algObj.Key = GetLegalKey(key, encryptionMode);
            algObj.IV = GetLegalVectorSize(key, encryptionMode);

            ICryptoTransform transform = algObj.CreateDecryptor();

            using (CryptoStream cryptoStream = new CryptoStream(memoryStream, transform, CryptoStreamMode.Read))
            {

                using (StreamReader reader = new StreamReader(cryptoStream)) 
                {
                    return reader.ReadToEnd();
                }
            }
        }

        private SymmetricAlgorithm GetEncryptionProviderObject(string encryptionMode)
        {
            SymmetricAlgorithm algObj = null;

            switch (encryptionMode)
            {
                case "DES":
                    algObj = new DESCryptoServiceProvider();
                    break;
                case "RC2":
                    algObj = new RC2CryptoServiceProvider();
                    break;
                case "Rijndael":
                    algObj = new RijndaelManaged();
                    break;
                case "TripleDES":
                    algObj = new TripleDESCryptoServiceProvider();
                    break;
                default:
                    algObj = new RijndaelManaged();
                    break;
            }

            return algObj;
        }

        private byte[] GetLegalKey(string Key, string encryptionMode)
        {
            string sTemp = Key;

            switch (encryptionMode)
            {
                case "DES":
                case "RC2":
                    if (Key.Length > 8)
                    {
                        sTemp = Key.Substring(0, 8);
                    }
                    break;
                case "TripleDES":
                    if (Key.Length > 16)
                    {
                        sTemp = Key.Substring(0, 16);
                    }
                    break;
                default:
                    if (Key.Length > 32)
                    {
                        sTemp = Key.Substring(0, 32);
                    }
                    break;
            }
            // A shorter key is padded with spaces to the next size the algorithm takes, e.g. 20
            // characters to 24 for Rijndael; a key of a legal size stays as it is.
            SymmetricAlgorithm algObj = GetEncryptionProviderObject(encryptionMode);
            while (!algObj.ValidKeySize(sTemp.Length * 8))
            {
                sTemp += " ";
            }

            return System.Text.Encoding.ASCII.GetBytes(sTemp);
        }

        private byte[] GetLegalVectorSize(string Key, string encryptionMode)
        {
            string sTemp = Key;
            switch (encryptionMode)
            {
                case "DES":
                case "RC2":
                    if (Key.Length > 8)
                    {
                        sTemp = Key.Substring(0, 8);
                    }
                    break;
                case "TripleDES":
                    if (Key.Length > 8)
                    {
                        sTemp = Key.Substring(0, 8);
                    }
                    break;
                default:
                    if (Key.Length > 16)
                    {
                        sTemp = Key.Substring(0, 16);
                    }
                    break;
            }
            // The vector is one block long, so a shorter key is padded with spaces to the block size.
            sTemp = sTemp.PadRight(GetEncryptionProviderObject(encryptionMode).BlockSize / 8);

            return System.Text.Encoding.ASCII.GetBytes(sTemp);
        }

        #endregion 

        #endregion
    }
}
