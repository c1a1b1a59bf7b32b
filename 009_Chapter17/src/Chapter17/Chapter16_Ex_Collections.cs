/*
 * Holds ADO.NET examples that run queries against the tbADO_TUT_1 and tbADO_TUT_2 tables and write
 * their results or a failure heading as HTML to the current response. Most methods build a
 * command, open their own connection and close it in a finally block. Ex08 and Ex14 instead return
 * an open reader whose connection closes with it, and Ex17 works on a connection the caller
 * supplies. No state is shared between methods.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Web;

namespace Chapter17
{
	/// <summary>
	/// Has no fields, so the methods are independent and may be called in any order. A connStr
	/// argument must suit the provider the method uses, SqlClient or OleDb.
	/// </summary>
	public class Chapter16_Ex_Collections
	{
		/// <summary>
		/// Reports only whether the connection opens, and any exception from Open gives the failure
		/// heading.
		/// </summary>
		public void Ex01()
		{

			string connStr = "server=(local);uid=AspDotNet;pwd=xxxx;database=AspDotNetBook";
			SqlConnection conn = new SqlConnection(connStr);
			try
			{
				conn.Open();
				HttpContext.Current.Response.Write("<h3>연결 성공!</h3>");
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>연결 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}

		}

		/// <summary>
		/// The same check through the OLE DB provider, which needs the Provider entry in the
		/// connection string.
		/// </summary>
		public void Ex02()
		{

			string connStr = "Provider=SQLOLEDB;server=(local);uid=AspDotNet;pwd=xxxx;database=AspDotNetBook";
			OleDbConnection conn = new OleDbConnection(connStr);
			try
			{
				conn.Open();
				HttpContext.Current.Response.Write("<h3>연결 성공!</h3>");
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>연결 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}

		}

		/// <summary>
		/// Both inserts run in one transaction, so they are stored together or not at all: if the
		/// second throws, Rollback undoes the first.
		/// </summary>
		public void Ex03(string connStr)
		{
			SqlConnection pConn = new SqlConnection(connStr);
			SqlCommand pCmd = new SqlCommand();
			pConn.Open();
			SqlTransaction pTran = pConn.BeginTransaction();
			// The command needs both the connection and the transaction, because SqlClient refuses
			// to execute on a connection with a pending transaction unless Transaction is set.
			pCmd.Connection = pConn;
			pCmd.Transaction = pTran;

			try
			{
				pCmd.CommandText = "insert into tbADO_TUT_1 ";
				pCmd.CommandText += "(integerType, stringType, datetimeType) ";
				pCmd.CommandText += "values(10, '문자열 1', '2002-04-20') ";
				pCmd.ExecuteNonQuery();

				pCmd.CommandText = "insert into tbADO_TUT_2 ";
				pCmd.CommandText += "(integerType, stringType) ";
				pCmd.CommandText += "values(10, '문자열 1') ";
				pCmd.ExecuteNonQuery();

				pTran.Commit();
				HttpContext.Current.Response.Write("<h3>기록 성공!</h3>");
			}
			catch(Exception e)
			{
				string msg = e.Message;
				pTran.Rollback();
				HttpContext.Current.Response.Write("<h3>기록 실패!</h3>");
				HttpContext.Current.Response.Write(msg + "<br>");
			}
			finally
			{
				pConn.Close();
			}

		}

		public void Ex04(string connStr)
		{
			string sql;
			sql = "select stringType from tbADO_TUT_1";
			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);

			conn.Open();
			try
			{
				SqlDataReader reader;
				reader = cmd.ExecuteReader();
				string out_msg;
				// Forward-only pass that writes one stringType value per line; an empty table
				// writes nothing.
				while(reader.Read())
				{
					out_msg = reader["stringType"].ToString();
					HttpContext.Current.Response.Write(out_msg + "<br>");
				}
				reader.Close();
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>데이터 읽기 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}
		}

		public void Ex05(string connStr)
		{
			string sql;
			sql = "select count(*) from tbADO_TUT_1";
			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);

			conn.Open();
			try
			{
				// ExecuteScalar returns the first column of the first row, and count(*) yields an
				// int, so the cast holds.
				int count = (int)cmd.ExecuteScalar();
				string out_msg = "행 갯수 : " + count;
				HttpContext.Current.Response.Write("<h3>" + out_msg + "</h3>");
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>데이터 읽기 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}
		}

		public void Ex06(string connStr)
		{
			string sql;
			sql = "insert into tbADO_TUT_1 ";
			sql+= "(integerType, stringType, datetimeType) ";
			// The current time goes into the SQL text as a yyyy-MM-dd HH:mm:ss literal, which the
			// server parses as the datetime value.
			sql+= "values(20, 'ExecuteNoneQuery 연습', '"+ DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "') ";

			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);

			int rows = 0;
			conn.Open();
			try
			{
				// This single-row insert reports 1 affected row.
				rows = cmd.ExecuteNonQuery();
				HttpContext.Current.Response.Write("<h3>영향받은 행 수 : " + rows + "</h3>");
			}
			catch(Exception)
			{
				HttpContext.Current.Response.Write("<h3>Insert 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}
		}

		public void Ex07(string connStr)
		{

			string sql;
			sql = "AdoTutSimpleSelect";
			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			// With StoredProcedure the command text is a procedure name rather than a statement.
			cmd.CommandType = CommandType.StoredProcedure;

			conn.Open();
			try
			{
				SqlDataReader reader;
				reader = cmd.ExecuteReader();
				string out_msg;
				while(reader.Read())
				{
					out_msg = reader["stringType"].ToString();
					HttpContext.Current.Response.Write(out_msg + "<br>");
				}
				reader.Close();
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>읽기 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}

		}

		/// <summary>
		/// Returns the reader open, with the whole table read through TableDirect. CloseConnection
		/// closes the connection when the caller closes the reader. Returns null if ExecuteReader
		/// throws.
		/// </summary>
		public OleDbDataReader Ex08(string connStr)
		{
			string sql;
			sql = "tbADO_TUT_1";
			OleDbConnection conn = new OleDbConnection(connStr);
			OleDbCommand cmd = new OleDbCommand(sql, conn);
			cmd.CommandType = CommandType.TableDirect;

			conn.Open();
			OleDbDataReader reader = null;
			try
			{
				reader = cmd.ExecuteReader(CommandBehavior.CloseConnection);
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>읽기 실패!</h3>");
			}

			return reader;

		}

		public void Ex09(string connStr)
		{


			string sql;
			sql = "insert into tbADO_TUT_1 ";
			sql+= "(integerType, stringType, datetimeType) ";
			// The apostrophe in o'clock is doubled so it does not end the SQL string literal.
			sql+= "values(9, '파라메터 테스트 1 - o''clock', '"+ DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + "') ";

			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			conn.Open();
			// Without try/finally, a failing insert throws to the caller.
			cmd.ExecuteNonQuery();
			conn.Close();

		}

		public void Ex10(string connStr)
		{

			string sql;
			sql = "insert into tbADO_TUT_1 ";
			sql+= "(integerType, stringType, datetimeType) ";
			sql+= "values(@integerType, @stringType, @datetimeType) ";

			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			// The values travel apart from the SQL text, so the apostrophe needs no escaping and
			// the time is sent as a typed DateTime.
			cmd.Parameters.Add("@integerType", SqlDbType.Int).Value = 10;
			cmd.Parameters.Add("@stringType", SqlDbType.VarChar, 50).Value = "파라메터 테스트 2 - o'clock";
			cmd.Parameters.Add("@datetimeType", SqlDbType.DateTime).Value = DateTime.Now;
			conn.Open();
			cmd.ExecuteNonQuery();
			conn.Close();
		}

		public void Ex11(string connStr)
		{

			string sql;
			sql = "select integerType, stringType ";
			sql+= "from tbADO_TUT_1 ";
			// OLE DB uses positional ? markers, so parameters bind by the order they are added,
			// not by name. The first value, 3, is the lower bound and the second, 6, the upper,
			// selecting integerType 3 through 6.
			sql+= "where integerType >= ? and integerType <= ?";

			OleDbConnection conn = new OleDbConnection(connStr);
			OleDbCommand cmd = new OleDbCommand(sql, conn);
			cmd.Parameters.Add("@min", SqlDbType.Int).Value = 3;
			cmd.Parameters.Add("@max", SqlDbType.Int).Value = 6;

			conn.Open();
			try
			{
				string space = "&nbsp;&nbsp;&nbsp;&nbsp;";
				OleDbDataReader reader;
				reader = cmd.ExecuteReader();
				string out_msg;
				while(reader.Read())
				{
					out_msg = reader["integerType"] + space;
					out_msg += reader["stringType"];
					HttpContext.Current.Response.Write(out_msg + "<br>");
				}

			}
			catch(Exception)
			{
				HttpContext.Current.Response.Write("<h3>데이터 읽기 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}

		}

		public void Ex12(string connStr)
		{

			string sql;
			sql = "Get_ADO_TUT_2_ByOUTPUT";
			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.Parameters.Add("@integerType", SqlDbType.Int).Value = 3;
			// @stringType gets no input value; the Output direction lets the procedure fill it,
			// and it is read only after ExecuteNonQuery returns.
			cmd.Parameters.Add("@stringType", SqlDbType.VarChar, 50);
			cmd.Parameters["@stringType"].Direction = ParameterDirection.Output;

			conn.Open(); 
			try
			{
				cmd.ExecuteNonQuery();
				string recv_msg = cmd.Parameters["@stringType"].Value.ToString();
				HttpContext.Current.Response.Write("<h3>OUTPUT 값 : " + recv_msg + "</h3>");
			}
			catch(Exception)
			{
				HttpContext.Current.Response.Write("<h3>저장 프로시저 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}

		}

		public void Ex13(string connStr)
		{
		
			string sql;
			sql = "Add_ADO_TUT_2";
			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.Parameters.Add("@integerType", SqlDbType.Int).Value = 30;
			cmd.Parameters.Add("@stringType", SqlDbType.VarChar, 50).Value = "파라메터 RETURN";
			// The ReturnValue direction is what binds this parameter to the integer the procedure
			// returns.
			cmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int);
			cmd.Parameters["RETURN_VALUE"].Direction = ParameterDirection.ReturnValue;

			conn.Open();
			try
			{
				cmd.ExecuteNonQuery();
				int ReturnValue;
				ReturnValue = (int)cmd.Parameters["RETURN_VALUE"].Value;
				HttpContext.Current.Response.Write("<h3>ReturnValue 값 : " + ReturnValue + "</h3>");
			}
			catch(Exception)
			{
				HttpContext.Current.Response.Write("<h3>저장 프로시저 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}

		}

		/// <summary>
		/// Like Ex08, it hands back an open reader, or null on failure, and the caller must close
		/// it to release the connection.
		/// </summary>
		public SqlDataReader Ex14(string connStr)
		{

			string s_connStr = connStr;
			
			string sql;
			sql = "select * from tbADO_TUT_1";
			
			SqlConnection conn = new SqlConnection(s_connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			conn.Open();
			 
			SqlDataReader pReader = null;
			try
			{
				pReader = cmd.ExecuteReader(CommandBehavior.CloseConnection);
				HttpContext.Current.Response.Write("<h3>데이터 읽기 성공!</h3>");
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>데이터 읽기 실패!</h3>");
			}

			return pReader;
		}

		public void Ex15(string connStr)
		{
			string sql;
			sql = "select * from tbADO_TUT_2";
			SqlConnection conn = new SqlConnection(connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);

			conn.Open();
			try
			{
				SqlDataReader reader;
				// KeyInfo asks for key and column metadata, so the schema table carries details
				// such as which columns form the key.
				reader = cmd.ExecuteReader(CommandBehavior.KeyInfo);
				DataTable schemaTable;
				schemaTable = reader.GetSchemaTable();

				DataRow row;
				// Each schema row describes one result column, and the inner loop writes each of
				// its properties as name = value.
				foreach(DataRow tempLoopVar_row in schemaTable.Rows)
				{
					row = tempLoopVar_row;
					foreach(DataColumn col in schemaTable.Columns)
					{
						HttpContext.Current.Response.Write(col.ColumnName + " = " + row[col] + "<br>");
					}
					HttpContext.Current.Response.Write("<br>");
				}
				reader.Close();
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>스키마 읽기 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}
		}

		public void Ex16(string connStr)
		{
			string s_connStr = connStr;
			
			string sql;
			sql = "select * from tbADO_TUT_1;";
			sql+= "select * from tbADO_TUT_2;";
			
			SqlConnection conn = new SqlConnection(s_connStr);
			SqlCommand cmd = new SqlCommand(sql, conn);
			 
			conn.Open();
			try
			{
				SqlDataReader reader;
				reader = cmd.ExecuteReader();

				// The loop body runs for the first result set before NextResult moves on.
				// NextResult returns false after the second select, ending the loop.
				do
				{
					string field_name = string.Empty;
					for(int i=0; i<reader.FieldCount; i++)
						field_name += reader.GetName(i) + "&nbsp;&nbsp;";
			
					HttpContext.Current.Response.Write(field_name + "<hr>");
			
					string space = "&nbsp;&nbsp;&nbsp;&nbsp;";
					// space becomes s + (s + s + s), four copies of four non-breaking spaces, 16
					// in all.
					space += space + space + space;
					while(reader.Read())
					{
						string out_msg;
						// Column 0 is read as an int in both result sets, so each table's first
						// column must be an integer and both must have a stringType column.
						out_msg = reader.GetInt32(0).ToString() + space;
						out_msg += reader["stringType"] + space;
						HttpContext.Current.Response.Write(out_msg + "<br>");
					}
					HttpContext.Current.Response.Write("<br><br>");

				}while(reader.NextResult());

			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>데이터 읽기 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}
		}

		/// <summary>
		/// Works only through IDbConnection, so the same code runs against whatever provider's
		/// connection is passed in. The connection must arrive unopened, because this method opens
		/// and closes it.
		/// </summary>
		public void Ex17(IDbConnection conn, string subject)
		{
			string sql;
			sql = "select integerType, stringType from tbADO_TUT_1";
			IDbCommand cmd = conn.CreateCommand();
			cmd.Connection = conn;
			cmd.CommandText = sql;
 
			HttpContext.Current.Response.Write("<h3>" + subject + "</h3>");
			conn.Open();
			try
			{
				IDataReader reader;
				reader = cmd.ExecuteReader();

				string field_name = string.Empty;
				for(int i=0; i<reader.FieldCount; i++)
					field_name += reader.GetName(i) + "&nbsp;&nbsp;";
			
				HttpContext.Current.Response.Write(field_name + "<hr>");
			
				// 읽기
				string space = "&nbsp;&nbsp;&nbsp;&nbsp;";
				space += space + space + space;
				while(reader.Read())
				{
					string out_msg;
					// The select puts integerType first, so GetInt32(0) reads it.
					out_msg = reader.GetInt32(0).ToString() + space;
					out_msg += reader["stringType"] + space;
					HttpContext.Current.Response.Write(out_msg + "<br>");
				}
				reader.Close();
				HttpContext.Current.Response.Write("<br><br>");
			}
			catch
			{
				HttpContext.Current.Response.Write("<h3>데이터 읽기 실패!</h3>");
			}
			finally
			{
				conn.Close();
			}

		}


	}
}
