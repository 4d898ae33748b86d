using System.IO;
using BelriBex.Common.Logging;
using Xunit;

namespace BelriBex.Common.Tests
{
	public class LoggingTests
	{
		// Events and messages are stamped with the time and appended; an error gets a header with the
		// date and time.
		[Fact]
		public void EachKindOfEntryIsAppendedToItsFileUnderTheLogPath()
		{
			string dir = Path.Combine(Path.GetTempPath(), "belribex-log-" + Path.GetRandomFileName());
			BelriBexLogging.LogPath = dir;
			try
			{
				Assert.False(BelriBexLogging.ErrorLogExists());
				BelriBexLogging.WriteEventLogFile("first event");
				BelriBexLogging.WriteEventLogFile("second event");
				BelriBexLogging.WriteMessageLogFile("a message");
				BelriBexLogging.WriteErrorLogFile("an error");

				string events = File.ReadAllText(Path.Combine(dir, BelriBexLogging.EventLogFile));
				Assert.Matches(@"^\[.+\] first event\r?\n\[.+\] second event", events);
				Assert.Contains("] a message", File.ReadAllText(Path.Combine(dir, BelriBexLogging.MessageLogFile)));
				string errors = File.ReadAllText(Path.Combine(dir, BelriBexLogging.ErrorLogFile));
				Assert.Matches(@"NEW LOG MESSAGE.*\r?\nDate: .+\r?\nTime: ", errors);
				Assert.EndsWith("an error\r\n", errors);
				Assert.True(BelriBexLogging.ErrorLogExists());
			}
			finally
			{
				BelriBexLogging.LogPath = "";
				Directory.Delete(dir, true);
			}
		}
	}
}
