using System.Data;
using System.Data.SqlClient;
using BelriBex.Shared.DataAccess;
using Xunit;

namespace BelriBex.Shared.DataAccess.Tests
{
	public class DataAccessTasksTests
	{
		// An OLE DB connection string, as the PMS stores it, is cleaned for SqlClient and opens a
		// SqlConnection on the same server and database.
		[Fact]
		public void OleDbConnectionStringIsCleanedForSqlServer()
		{
			const string oleDb = "Provider=SQLOLEDB.1;Data Source=127.0.0.1,14330;Initial Catalog=Practice;Auto Translate=True;User ID=sa;Password=pw";
			Assert.Throws<System.ArgumentException>(() => DataAccessTasks.CreateDbConnection(oleDb, DatabaseProvider.SqlServer));

			var cleaned = DataAccessTasks.CleanUpConnectionString(oleDb, DatabaseProvider.SqlServer);
			Assert.DoesNotContain("Provider", cleaned);
			Assert.DoesNotContain("Auto Translate", cleaned);

			var cn = DataAccessTasks.CreateDbConnection(cleaned, DatabaseProvider.SqlServer);
			Assert.IsType<SqlConnection>(cn);
			var csb = new SqlConnectionStringBuilder(cn.ConnectionString);
			Assert.Equal("127.0.0.1,14330", csb.DataSource);
			Assert.Equal("Practice", csb.InitialCatalog);
			Assert.Equal("sa", csb.UserID);
		}

		[Fact]
		public void RemovingAPropertyMatchesCaseOnlyWhenAsked()
		{
			Assert.Equal("A=1;", DataAccessTasks.RemoveConnectionStringProperty("A=1;B=2", "B"));
			Assert.Equal("a=1;b=2;", DataAccessTasks.RemoveConnectionStringProperty("a=1;b=2", "B"));
			Assert.Equal("a=1;", DataAccessTasks.RemoveConnectionStringProperty_CaseInsensitive("a=1;b=2", "B"));
			Assert.Equal("Data Source=x;", DataAccessTasks.RemoveConnectionStringProperty_CaseInsensitive("OLE DB Services=-2;Data Source=x;", "ole db services"));
		}

		[Fact]
		public void CommandsAndAdaptersComeFromTheConnectionsProvider()
		{
			var cmd = DataAccessTasks.CreateDbCommand("select 1", "Data Source=127.0.0.1", DatabaseProvider.SqlServer);
			Assert.IsType<SqlCommand>(cmd);
			Assert.Equal(CommandType.Text, cmd.CommandType);
			Assert.IsType<SqlDataAdapter>(DataAccessTasks.CreateDataAdapter(cmd));

			var p = DataAccessTasks.CreateDataLayer(cmd).CreateParameter(
				new BelriBexParameterRequest(ParameterDirection.Input, BelriBexDbType.Int32, "@id", null));
			Assert.Equal(DbType.Int32, p.DbType);
			Assert.Equal(System.DBNull.Value, p.Value);
		}
	}

	public class DataAccessInitializerTests
	{
		[Fact]
		public void TheChosenDatabaseTypeSelectsAndKeepsItsConnectionString()
		{
			var init = new DataAccessInitializer("shared", "practice", DatabaseProvider.SqlServer, BelriBexDatabaseType.PracticePomisDatabase);
			Assert.Equal("practice", init.ConnectionString);

			init.DatabaseTypeToUse = BelriBexDatabaseType.SharedPomisDatabase;
			Assert.Equal("shared", init.ConnectionString);

			init.ConnectionString = "shared2";
			Assert.Equal("shared2", init.SharedDBConnectionString);
			Assert.Equal("practice", init.PracticeDBConnectionString);

			Assert.Throws<System.ArgumentException>(() => init.DatabaseTypeToUse = (BelriBexDatabaseType)7);
		}
	}
}
