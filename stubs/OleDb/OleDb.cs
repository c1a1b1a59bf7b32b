// Stand-in for System.Data.OleDb, the OLE DB .NET provider: Mono's throws NotImplementedException (and the finalizer of
// a half-built object ends the process), and the OLE DB providers are Windows DLLs. Compiled as source into the C#
// parts that use it (010_Chapter18), where it takes precedence over System.Data's types (warning CS0436). Only the
// members the code calls; Provider=SQLOLEDB is handed on to System.Data.SqlClient (the SQL Server stand-in).
// OleDb.vb is the same stand-in for the Visual Basic parts.
namespace System.Data.OleDb
{
	using System.Data;
	using System.Data.Common;
	using System.Data.SqlClient;

	public class OleDbConnection
	{
		internal SqlConnection sqlConnection;

		/// <summary>
		/// Takes an OLE DB connection string; Provider names the provider and is dropped, the rest goes to SqlClient.
		/// </summary>
		public OleDbConnection(string connectionString)
		{
			DbConnectionStringBuilder builder = new DbConnectionStringBuilder();
			builder.ConnectionString = connectionString;
			builder.Remove("Provider");
			sqlConnection = new SqlConnection(builder.ConnectionString);
		}
	}

	public class OleDbDataAdapter
	{
		private SqlDataAdapter sqlAdapter;

		public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection)
		{
			sqlAdapter = new SqlDataAdapter(selectCommandText, selectConnection.sqlConnection);
		}

		public int Fill(DataSet dataSet, string srcTable)
		{
			return sqlAdapter.Fill(dataSet, srcTable);
		}
	}
}
