using System.Data;
using System.Data.SqlClient;
using BelriBex.Common;

namespace HL7.DataLayer.SqlServerDL.Tests
{
	/// <summary>
	/// The practice and shared databases of these tests: two catalogs of the SQL Server stand-in that
	/// .ci/run starts on 127.0.0.1:14330.
	/// </summary>
	internal static class PracticeDb
	{
		public const int Port = 14330;
		public const string Practice = "HL7PracticeTests";
		public const string Shared = "HL7SharedTests";

		/// <summary>The login of one catalog, as the HL7 service keeps it.</summary>
		public static CLoginInfo Login(string database)
		{
			return new CLoginInfo { Server = "127.0.0.1," + Port, Database = database, LoginName = "sa", Password = "pw" };
		}

		/// <summary>A data layer connected to both databases, as the HL7 service sets it up.</summary>
		public static CSqlServer Connect()
		{
			CSqlServer sql = new CSqlServer();
			sql.SetPracticeConnectionString(Login(Practice));
			sql.SetSharedDataConnectionString(Login(Shared));
			return sql;
		}

		/// <summary>Runs one statement; values are passed as @p0, @p1, ...</summary>
		public static void Execute(string database, string sql, params object[] values)
		{
			Table(database, sql, values);
		}

		/// <summary>The first value of one query; values are passed as @p0, @p1, ...</summary>
		public static object Scalar(string database, string sql, params object[] values)
		{
			DataTable table = Table(database, sql, values);
			return table.Rows.Count == 0 ? null : table.Rows[0][0];
		}

		/// <summary>The rows of one query; values are passed as @p0, @p1, ...</summary>
		public static DataTable Table(string database, string sql, params object[] values)
		{
			string connectionString = "Data Source=127.0.0.1," + Port + ";Initial Catalog=" + database + ";User ID=sa;Password=pw;Connect Timeout=5";
			using (SqlDataAdapter adapter = new SqlDataAdapter(sql, connectionString))
			{
				for (int i = 0; i < values.Length; i++)
					adapter.SelectCommand.Parameters.AddWithValue("@p" + i, values[i]);
				DataTable table = new DataTable();
				adapter.Fill(table);
				return table;
			}
		}
	}
}
