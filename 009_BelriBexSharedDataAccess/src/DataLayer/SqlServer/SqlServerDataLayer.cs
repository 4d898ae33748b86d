using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Xml;

namespace BelriBex.Shared.DataAccess.DataLayer.SqlServer
{
	/// <summary>
	/// The SQL Server data layer, over System.Data.SqlClient.
	/// </summary>
	internal class SqlServerDataLayer : IDataLayer, IXmlReaderDataLayer
	{
		public IDbConnection CreateDbConnection(string connectionString)
		{
			return new SqlConnection(connectionString);
		}

		public IDbDataAdapter CreateDataAdapter()
		{
			return new SqlDataAdapter();
		}

		public IDbDataParameter CreateParameter(BelriBexParameterRequest parameterRequest)
		{
			var param = new SqlParameter();
			param.ParameterName = parameterRequest.ParameterName;
			param.Direction = parameterRequest.Direction;
			// The enum names follow System.Data.DbType; Text is the one SQL Server type it lacks. A
			// value's name is looked up among the DbType names, since the CP names share values.
			if (parameterRequest.DbType == BelriBexDbType.Text)
				param.SqlDbType = SqlDbType.Text;
			else
				param.DbType = (DbType)Enum.Parse(typeof(DbType), Array.Find(Enum.GetNames(typeof(BelriBexDbType)),
					name => Enum.IsDefined(typeof(DbType), name) && (BelriBexDbType)Enum.Parse(typeof(BelriBexDbType), name) == parameterRequest.DbType));
			param.Value = parameterRequest.Value ?? DBNull.Value;
			return param;
		}

		public DataSet FillDataSet(IDbCommand selectCmd, out int rowsAdded)
		{
			return FillDataSet(selectCmd, new DataSetRequest(), out rowsAdded);
		}

		public DataSet FillDataSet(IDbCommand selectCmd, DataSetRequest request, out int rowsAdded)
		{
			var ds = new DataSet();
			using (var da = new SqlDataAdapter((SqlCommand)selectCmd))
				rowsAdded = da.Fill(ds, request.StartRecord, request.MaxRecords, request.SourceTable);
			return ds;
		}

		public DataTable FillDataTable(IDbCommand selectCmd, out int rowsAdded)
		{
			return FillDataTable(selectCmd, new DataTableRequest(), out rowsAdded);
		}

		public DataTable FillDataTable(IDbCommand selectCmd, DataTableRequest request, out int rowsAdded)
		{
			var dt = new DataTable();
			using (var da = new SqlDataAdapter((SqlCommand)selectCmd))
				rowsAdded = da.Fill(request.StartRecord, request.MaxRecords, dt);
			return dt;
		}

		// SQL Server sets no limit on the queries run over one open connection.
		public int MaxQueriesPerOpenConnection
		{
			get { return int.MaxValue; }
		}

		public void ClearConnectionPool(string connectionString)
		{
			using (var cn = new SqlConnection(connectionString))
				SqlConnection.ClearPool(cn);
		}

		public void ClearConnectionPool(IDbConnection cn)
		{
			SqlConnection.ClearPool((SqlConnection)cn);
		}

		/// <summary>
		/// The properties of the string, as written there, that SqlClient does not know (the OLE DB
		/// ones such as Provider or Auto Translate).
		/// </summary>
		public IList<string> GetInvalidConnectionStringProperties(string connString)
		{
			var known = new SqlConnectionStringBuilder();
			var invalid = new List<string>();
			foreach (var part in connString.Split(';'))
			{
				var eq = part.IndexOf('=');
				if (eq <= 0)
					continue;
				var prop = part.Substring(0, eq).Trim();
				if (!known.ContainsKey(prop))
					invalid.Add(prop);
			}
			return invalid;
		}

		public XmlReader CreateXmlReader(IDbCommand cmd)
		{
			return ((SqlCommand)cmd).ExecuteXmlReader();
		}
	}
}
