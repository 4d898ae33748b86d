using BelriBex.Common.Cryptography;
using Xunit;

namespace BelriBex.Common.Tests
{
	// The shared initializer a host program fills: its connection strings (stored encrypted) are
	// opened against the practice database, here the SQL Server stand-in that .ci/run starts on
	// 127.0.0.1:14330.
	public class InitializerTests
	{
		private const string Practice = "Data Source=127.0.0.1,14330;Initial Catalog=BelriBexTests;User ID=sa;Password=pw;Connect Timeout=5";
		private const string Shared = "Data Source=127.0.0.1,14330;Initial Catalog=BelriBexShared;User ID=sa;Password=pw;Connect Timeout=5";

		[Fact]
		public void WelnenixConnectionsOpenOnSqlServerAndAMissingOneIsReported()
		{
			IBelriBexInitializer init = BelriBexInitializer.GetInitializer();
			try
			{
				init.ApplicationID = "Welnenix";
				init.PracticeDBConnectionString = new ObreNixCryptography().EncryptText(Practice);
				init.SharedDBConnectionString = Shared;
				Assert.True(init.ValidateDBConnectionStrings());
				Assert.False(init.HasError);

				init.SharedDBConnectionString = "";
				Assert.False(init.ValidateDBConnectionStrings());
				Assert.Equal("No Shared DB ConnectionString. ", init.Error.ErrorMessage);

				init.SharedDBConnectionString = Shared.Replace("14330", "1");
				Assert.False(init.ValidateDBConnectionStrings());
				Assert.StartsWith("Exception Occurred", init.Error.ErrorMessage);
			}
			finally
			{
				init.CleanUpYourJunk();
			}
		}
	}
}
