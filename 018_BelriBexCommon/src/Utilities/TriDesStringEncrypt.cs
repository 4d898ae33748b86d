using System;
using System.Runtime.InteropServices;
using System.IO; 
using System.Security.Cryptography; 
using BelriBex.Common.Logging;


namespace BelriBex.Common.Utilities
{
	// Handles TripleDES encrypting and decrypting of strings.
	// No error handling has been added.
	[ComVisible(false)]
	public class TriDesStringEncrypt
	{
		// Private initialization vectors and key vectors.
		// These values are important to encrypting and decrypting. 
		// You should change these values, and keep them secret.
		// Values must be 8 bytes for IV and 24 bytes for the Key.
		private static byte[] IV_Info = {1,2,3,4,5,6,7,8};
		private static byte[] Key_Info = {1,2,3,4,5,6,7,8,9,10,11,12,13,14,15,16,17,18,19,20,21,22,23,24};

		// Encrypts string.
		// Encrypts string with the default key and initialization vectors.
		public static string EncryptString(string SourceString)
		{
			return EncryptString(SourceString, Key_Info, IV_Info);
		}

		// Encrypts string.
		// Encrypts string with key and initialization vectors specified in parameters.
		public static string EncryptString(string SourceString, byte[] Key_Encrypt, byte[] IV_Encrypt)
		{
			TripleDESCryptoServiceProvider ObjCSP = new TripleDESCryptoServiceProvider(); 
            MemoryStream ObjMStream = new MemoryStream(); 
            CryptoStream ObjCStream = new CryptoStream(ObjMStream, ObjCSP.CreateEncryptor(Key_Encrypt, IV_Encrypt), CryptoStreamMode.Write); 
			byte[] bBytes = SimpleStringBinaryConverter.GetCharBytes(SourceString.Length.ToString() + " " + SourceString);

			ObjCStream.Write(bBytes, 0, bBytes.Length);
			ObjCStream.FlushFinalBlock();
			
			string sR = BinaryEncoder.BinaryToString(ObjMStream.ToArray());
			ObjCStream.Close();
			ObjMStream.Close();

			return sR;
		}

		// Decrypts string.
		// Decrypts string with the default key and initialization vectors.
		public static string DecryptString(string SourceString)
		{
			return DecryptString(SourceString, Key_Info, IV_Info);
		}

		// Decrypts string.
		// Decrypts string with key and initialization vectors specified in parameters.
		public static string DecryptString(string SourceString, byte[] Key_Encrypt, byte[] IV_Encrypt)
		{
			TripleDESCryptoServiceProvider ObjCSP = new TripleDESCryptoServiceProvider(); 
            byte[] bBytes = BinaryEncoder.StringToBinary(SourceString,false); 
            MemoryStream ObjMStream = new MemoryStream(bBytes); 
            CryptoStream ObjCStream = new CryptoStream(ObjMStream,ObjCSP.CreateDecryptor(Key_Encrypt, IV_Encrypt), CryptoStreamMode.Read); 

			byte[] bA = new byte[bBytes.Length+64];
			ObjCStream.Read(bA,0,bA.GetLength(0));
			string sR = SimpleStringBinaryConverter.GetCharString(bA);
			int iP = sR.IndexOf(' ');

			if (iP > 0)
				sR = sR.Substring(iP+1, int.Parse(sR.Substring(0,iP)));
			else
				sR = "";

			ObjCStream.Close(); 
			ObjMStream.Close(); 

			return sR;
		}
	}
}
