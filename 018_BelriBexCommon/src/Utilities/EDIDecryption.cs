using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common.Utilities
{
	[ComVisible(false)]
	public class EDIDecryption
	{
		const int KEY_STR_LEN = 5;          // Length of embedded encryption key string

		// Used to increase text length
		// to increase encryption strength
		const int MAX_EXTRA_CHARS = 7;
		const int EST_CODE = 1;               // Usage codes for Encryption string
		const int EST_FILENAME = 2;
		const int EST_TEXT = 3;
		const string KEY_ENCRYPTION_STR = "7:i#t~<Tm*I{cC1-+AygowsP}Zeb,WRp5^k?>QzV_BMF4u3!XH;/)=(8dhEUnD.OJ6%0@G2&rNfqSv\\ja[LxYK$]l9";
		const int SPLIT_KEY_INDEX = 4;                     // Splits key at this index for embedding
		const string VALID_CODE_CHARS = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";
		const string VALID_FILENAME_CHARS = "!#$%&'()-0123456789@ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz^_`{}~\x7F\x83\xA1\xA2\xA3\xA5\xAA\xB0\xB1\xB2\xB5\xB7\xBA\xBB\xBC\xBD\xBF\xC4\xC5\xC6\xC7\xC9\xD1\xD6\xDC\xDF\xF7";
		const string VALID_TEXTSTR_CHARS = "!#$%&()-0123456789@ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz^_`{}~\x7F\x83\xA1\xA2\xA3\xA5\xAA\xB0\xB1\xB2\xB5\xB7\xBA\xBB\xBC\xBD\xBF\xC4\xC5\xC6\xC7\xC9\xD1\xD6\xDC\xDF\xF7 ;:\",.*/\\<>?|+=";
		static int m_CurrRandNum;
		static Random m_RandomNumGen;

		public EDIDecryption()
		{
			m_RandomNumGen = new Random();
			m_CurrRandNum = m_RandomNumGen.Next() & 0xFFFF;
		}

		#region Shared Methods

		// *** Random number generator methods ***
		// It generates this sequence: m_CurrRandNum = (m_CurrRandNum * 17405 + 196) mod 65536
		static int RandNum(int Value)
		{
			m_CurrRandNum = (m_CurrRandNum * 17405 + 196) & 0xFFFF;
			float normRandNum = (float)m_CurrRandNum / 65536;                        // Normalize 0 to 1
			int RandNum_ = (int)decimal.Truncate((decimal)(Value * normRandNum));
			return RandNum_;
		}

		// Used to generate a random number sequence to be used
		// as an encryption string based on a seed for usage in
		// encryption or decryption. Depending on which usage type
		// the function preloads usage specific characters, which in
		// essence serve as the encrpytion strings
		static string Generate_Encryption_Code(int seed, byte EncStrType)
		{
			string functionReturnValue;
			int randnumTmp;
			int currRandNum_SaveExisting = m_CurrRandNum;
			// Seed the RandNumber for the encryption/decryption session
			m_CurrRandNum = seed;

			// Init Returned ENCRYPTED string
			functionReturnValue = "";

			// Explicitly initialize encryption parameters
			string temp_Encryption_Str;
			switch (EncStrType)
			{
				case EST_CODE:
					temp_Encryption_Str = VALID_CODE_CHARS;
					break;
				case EST_FILENAME:
					temp_Encryption_Str = VALID_FILENAME_CHARS;
					break;
				default:
					temp_Encryption_Str = VALID_TEXTSTR_CHARS;
					break;
			}

			// "Generate Encryption/Decryption string based on the
			// random numbers and valid chars in text string chars
			while (temp_Encryption_Str.Length > 0)
			{
			randnumTmp = RandNum(temp_Encryption_Str.Length);

			functionReturnValue = functionReturnValue + temp_Encryption_Str[randnumTmp];
			temp_Encryption_Str = temp_Encryption_Str.Remove(randnumTmp, 1);
			}

			// Restore previous random number state
			m_CurrRandNum = currRandNum_SaveExisting;

			return functionReturnValue;
		} // End Generate_Encryption_Code

		// Function to Decrypt string based on a specified encryption key
		// text_str -> Text string to be decrypted, key -> Encryption Key
		static string Decrypt_With_Key(string text_str, int key, byte EncStrType)
		{
			string functionReturnValue;
			string encryption_Chars;        // The set chars used for Encryption
			string encryption_Str;        // The generated Encrytion Text
			int indexchar;                 // Used to Index a character from the
			// text string to be decrypted
			int i;
			int free_Space;
			bool isFilename;
			int injectReset = 0;
			int injectCounter;
			int prob_Threshold = 0;
			string decrypt_String = "";

			encryption_Str = Generate_Encryption_Code(key, EncStrType);

			// Save the random number state and seed it with the key
			int currRandNum_SaveExisting = m_CurrRandNum;
			m_CurrRandNum = key;

			// Explicitly set EncStrType to ensure outside function can't override
			switch (EncStrType)
			{
				case EST_CODE:
					encryption_Chars = VALID_CODE_CHARS;
					isFilename = false;
					break;
				case EST_FILENAME:
					encryption_Chars = VALID_FILENAME_CHARS;
					isFilename = true;
					break;
				default:
					encryption_Chars = VALID_TEXTSTR_CHARS;
					isFilename = false;
					break;
			}

			// Check the Type of Encryption to determine additional steps.
			switch (EncStrType)
			{
				case EST_CODE:
				case EST_FILENAME:
					injectCounter = 0;
					free_Space = text_str.Length;
					prob_Threshold = 0;
					break;
				default:
					injectCounter = RandNum(MAX_EXTRA_CHARS + 1);
					free_Space = text_str.Length - injectCounter;
					if (free_Space > 0)
					{
						prob_Threshold = (int)decimal.Truncate((decimal)(50 * injectCounter / free_Space));
					}
					else
					{
						prob_Threshold = 0;
					}
					break;
			}

			// Extract original Text chars based on extra chars injected into
			// encrypted data string. The more extra chars injected, the higher
			// penetration and confusing code readers will have on the encrypted
			// data, thereby rendering it virtually undecipherable
			i = 0;
			while (free_Space > 0)
			{
				if (injectCounter > 0)
				{
					if (prob_Threshold >= RandNum(100) + 1)
					{
						RandNum(0);

						i++;
						injectCounter--;
					}
				}

				indexchar = encryption_Str.IndexOf(text_str[i]);

				if (indexchar < 0)
				{
					decrypt_String = decrypt_String + text_str[i].ToString();
				}
				else
				{
					indexchar = indexchar - RandNum(encryption_Chars.Length) - 1;
					while (indexchar < 0)
					{
						indexchar = indexchar + encryption_Chars.Length;
					}

					decrypt_String = decrypt_String + encryption_Chars[indexchar];
				}

				if (text_str[i] == '\\' && isFilename)
				{
					m_CurrRandNum = key;
				}

				// Move to next character for decryption
				i = i + 1;
				free_Space = free_Space - 1;
			}

			// Restore previous random number state
			m_CurrRandNum = currRandNum_SaveExisting;

			functionReturnValue = decrypt_String;
			return functionReturnValue;
		}   // End Decrypt_With_Key

		// Converts Key words string into usable
		// encryption key value
		static int String_To_Key(ref string key_str)
		{
			byte i;
			int lastIndex;
			int this_Index;

			int encStrLen = KEY_ENCRYPTION_STR.Length;

			int key_Value = 0;

			// Init i to 1 to compare consequent index positions
			for (i = 1; i < key_str.Length; i++)
			{
				// Search returns 0 based index so
				// no need to add 1 to get proper index
				this_Index = KEY_ENCRYPTION_STR.IndexOf(key_str[i]);
				int incrementBy = this_Index - KEY_ENCRYPTION_STR.IndexOf(key_str[i - 1]);

				if (incrementBy < 0)
				{
					incrementBy = incrementBy + encStrLen;
				}

				if (incrementBy == 16)
				{
					incrementBy = 0;
				}
				key_Value = key_Value << 4 | (incrementBy & 0x000F);
			}

			// Reverse the Bits around to properly serialize the key
			lastIndex = 0;
			for (i = 0; i < 4; i++)
			{
				lastIndex = lastIndex << 4 | key_Value & 0x000F;
				key_Value = key_Value >> 4;
			}
			return lastIndex;
		}

		// Retrieves embedded key from encrypted string
		static int Get_Embedded_Key(string text_str)
		{
			int functionReturnValue;
			int text_Len;
			string key_str;
			int key;

			key = -1;

			text_Len = text_str.Length - 1 + 1;

			// Check if Text length is long enough to have a key
			if (!(text_Len < KEY_STR_LEN))
			{
				key_str = text_str.Substring(0, SPLIT_KEY_INDEX) + text_str.Substring(text_Len - 1);

				key = String_To_Key(ref key_str);
			}

			functionReturnValue = key;
			return functionReturnValue;
		}

		// Decrypts Encrypted string with embedded key
		// -> text_str string to be decrypted
		static string Decrypt_With_Embedded_Key(ref string text_str, byte EncStrType)
		{
			string functionReturnValue;
			int key;                        // The embedded Key
			int ranIndex;                   // For Random encrytion
			int text_Len;                   // Length of original string
			functionReturnValue = "";

			// Obtain the key from the encrypted string
			key = Get_Embedded_Key(text_str);

			// Check if the key was properly get and valid
			if (key != -1)
			{
				// Isolate text string from encrypted embedded key code
				// Validate Length of string before processing
				text_Len = text_str.Length - 1 + 1;
				if (!(text_Len < KEY_STR_LEN))
				{
					// Decrypt Text String with Key
					functionReturnValue = Decrypt_With_Key(text_str.Substring(SPLIT_KEY_INDEX, text_Len - SPLIT_KEY_INDEX - 1), key, EncStrType);
				}
			}
			else
			{
				// If no key is found, generate 50 random
				// characters based on Random range generation
				int count = 1;
				while (count <= 50)
				{
					ranIndex = RandNum(VALID_TEXTSTR_CHARS.Length);

					functionReturnValue = functionReturnValue + VALID_TEXTSTR_CHARS[ranIndex];

					count++;
				}
			}
			return functionReturnValue;
		}

		public static string Decrypt_Text(string text_str)
		{
			string functionReturnValue;
			functionReturnValue = Decrypt_With_Embedded_Key(ref text_str, EST_TEXT);
			return functionReturnValue;
		}
		public static string Decrypt_Text_With_Key(string encryptedText, int key)
		{
			string functionReturnValue;
			functionReturnValue = Decrypt_With_Key(encryptedText, key, EST_TEXT);
			return functionReturnValue;
		}
		#endregion Shared Methods
	} // End Class
} // End Namespace
