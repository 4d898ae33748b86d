using BelriBex.Common.Cryptography;
using Xunit;

namespace BelriBex.Common.Tests
{
	// The ObreNix cipher of credentials and connection strings handed between the programs. The
	// PMS back end decrypts its start-up arguments with it, with no initializer set up first.
	public class CryptographyTests
	{
		private const string Practice = "Data Source=127.0.0.1,14330;Initial Catalog=BelriBexTests;User ID=sa;Password=pw";

		[Fact]
		public void TextRoundTripsWithTheEmbeddedKeyAndWithAGivenKey()
		{
			var crypto = new ObreNixCryptography();
			const string text = "Administrator: s3cret pass;word";

			string encrypted = crypto.EncryptText(text);
			Assert.NotEqual(text, encrypted);
			Assert.Equal(text, crypto.DecryptText(encrypted));
			Assert.Equal(text, new ObreNixCryptography().DecryptText(encrypted));

			string keyed = crypto.EncryptText(text, 4711);
			Assert.Equal(text, crypto.DecryptText(keyed, 4711));
			Assert.NotEqual(text, crypto.DecryptText(keyed, 4712));

			// A key of no size the algorithm takes: 20 characters for Rijndael, 5 (and a vector of 5) for DES.
			foreach (string[] mode in new[] { new[] { "Rijndael", "twenty characters!!!" }, new[] { "DES", "short" } })
				Assert.Equal(text, crypto.DecryptText(crypto.EncryptText(text, mode[1], mode[0]), mode[1], mode[0]));
		}

		[Fact]
		public void AnEncryptedConnectionStringIsDecryptedAndAPlainOnePassesThrough()
		{
			string encrypted = new ObreNixCryptography().EncryptText(Practice);

			Assert.Equal(Practice, Cryptography.Cryptography.DecryptConnectionString(encrypted));
			Assert.Equal(Practice, Cryptography.Cryptography.DecryptConnectionString(Practice));
		}

		[Fact]
		public void BinaryStringsRoundTrip()
		{
			var crypto = new ObreNixCryptography();
			string encrypted = crypto.EncryptBinaryString("Ümlaut & text");
			Assert.Matches("^[0-9A-F]+$", encrypted);
			Assert.Equal("Ümlaut & text", crypto.DecryptBinaryString(encrypted));
			Assert.Throws<BelriBexError>(() => crypto.DecryptBinaryString("not binary"));
		}
	}
}
