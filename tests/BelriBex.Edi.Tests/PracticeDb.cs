using System.Data.SqlClient;
using BelriBex.Common;

namespace BelriBex.Edi.Tests
{
	/// <summary>
	/// The practice database of these tests: a catalog of the SQL Server stand-in that .ci/run starts
	/// on 127.0.0.1:14330, reached through the shared initializer as a Welnenix host fills it.
	/// </summary>
	internal static class PracticeDb
	{
		public const int Port = 14330;

		public static readonly string ConnectionString =
			"Data Source=127.0.0.1," + Port + ";Initial Catalog=BelriBexEdiTests;User ID=sa;Password=pw;Connect Timeout=5";

		/// <summary>The shared initializer of a Welnenix practice on this database; clean it up after use.</summary>
		public static IBelriBexInitializer UseWelnenixPractice()
		{
			IBelriBexInitializer init = BelriBexInitializer.GetInitializer();
			init.ApplicationID = "Welnenix";
			init.PracticeDBConnectionString = ConnectionString;
			return init;
		}

		/// <summary>Runs one statement; values are passed as @p0, @p1, ...</summary>
		public static void Execute(string sql, params object[] values)
		{
			using (SqlConnection cn = new SqlConnection(ConnectionString))
			using (SqlCommand cmd = new SqlCommand(sql, cn))
			{
				for (int i = 0; i < values.Length; i++)
					cmd.Parameters.AddWithValue("@p" + i, values[i]);
				cn.Open();
				cmd.ExecuteNonQuery();
			}
		}

		/// <summary>The first value of one query; values are passed as @p0, @p1, ...</summary>
		public static object Scalar(string sql, params object[] values)
		{
			using (SqlConnection cn = new SqlConnection(ConnectionString))
			using (SqlCommand cmd = new SqlCommand(sql, cn))
			{
				for (int i = 0; i < values.Length; i++)
					cmd.Parameters.AddWithValue("@p" + i, values[i]);
				cn.Open();
				return cmd.ExecuteScalar();
			}
		}
	}
}
