/*
 * Reads and writes bulletin-board posts in SQL Server, mostly through stored procedures. Each
 * method opens its own connection from the "connectionString" app setting. GetList and GetContent
 * return an open SqlDataReader, so the connection stays open until the caller closes that reader.
 * AddNew, InsertReply and Modify write the post row, then store each uploaded file in a table
 * whose name is looked up per board with SP_GET_TABLENAME and suffixed with "Files". DeleteOne
 * removes rows from that same table. Within each call these writes share one transaction, and
 * several methods report their result through the procedure's return value.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using PelvoRa.Components;

namespace PelvoRa.Components
{
	/// <summary>
	/// BoardDB와 관련된 요약 설명입니다.
	/// </summary> 
	public class BoardDB	
	{

		/// <summary>
		/// The class keeps no fields, so one instance can serve any number of calls; every method
		/// builds its own connection and commands.
		/// </summary>
		public BoardDB()
		{
		}

		public SqlDataReader GetList(int intPage, int intRowCount, int intTableID)
		{
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);

			SqlCommand oCmd = new SqlCommand();
			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_BOARD_LIST";
			oCmd.CommandType = CommandType.StoredProcedure;
		  
			oCmd.Parameters.Add(new SqlParameter("@PAGE",        SqlDbType.Int,4)).Value		= intPage;
			oCmd.Parameters.Add(new SqlParameter("@ROW_COUNT",   SqlDbType.Int,4)).Value		= intRowCount;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID", SqlDbType.Int,4)).Value		= intTableID;

			oConn.Open();
			
			SqlDataReader oRd;
			// CommandBehavior.CloseConnection ties the connection's lifetime to the reader;
			// closing the connection here instead would leave the returned reader unusable.
			oRd = oCmd.ExecuteReader(CommandBehavior.CloseConnection);
			return oRd;

		}

		/// <summary>
		/// Follows the same pattern as GetList: it returns an open reader over SP_GET_CONTENT's
		/// result for post intPID, and the caller releases the connection by closing the reader.
		/// </summary>
		public SqlDataReader GetContent(int intPID, int intTableID)
		{

			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);

			SqlCommand oCmd = new SqlCommand();
			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_GET_CONTENT";
			oCmd.CommandType = CommandType.StoredProcedure;

			oCmd.Parameters.Add(new SqlParameter("@PID",     SqlDbType.Int,4)).Value		= intPID;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID", SqlDbType.Int,4)).Value		= intTableID;

			oConn.Open();
			
			SqlDataReader oRd;
			oRd = oCmd.ExecuteReader(CommandBehavior.CloseConnection);
			return oRd;
		}
		
		/// <summary>
		/// Runs SP_DELETE_ONE with the supplied password and clears the post's attachment rows in
		/// one transaction, returning whatever integer the procedure returns.
		/// </summary>
		public int DeleteOne(int intPID, int intTableID, string sPassword)
		{
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);
			SqlCommand oCmd = new SqlCommand();

			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_DELETE_ONE";
			oCmd.CommandType = CommandType.StoredProcedure;
			// The ReturnValue parameter is filled only after the command executes, so it is read
			// at the end of the method rather than here.
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			oCmd.Parameters.Add(new SqlParameter("@PID",        SqlDbType.Int,4)).Value		= intPID;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID",    SqlDbType.Int,4)).Value		= intTableID;
			oCmd.Parameters.Add(new SqlParameter("@PASSWORD",   SqlDbType.VarChar,20)).Value = sPassword;

			oConn.Open();

			// Files 테이블을 검색해서 파일이 있으면 삭제해준다. 
			SqlCommand oCmdGetTable = new SqlCommand();
			oCmdGetTable.Connection = oConn;
			oCmdGetTable.CommandText = "SP_GET_TABLENAME";
			oCmdGetTable.CommandType = CommandType.StoredProcedure;
			oCmdGetTable.Parameters.Add(new SqlParameter("@BBSID",      SqlDbType.Int, 4)).Value = intTableID;
			SqlParameter output = new SqlParameter("@TABLENAME", SqlDbType.VarChar, 30);
			output.Direction	= ParameterDirection.Output;
			oCmdGetTable.Parameters.Add(output);

			// The table-name lookup runs before BeginTransaction, so it is not part of the
			// transaction. Once a local transaction is pending, SqlClient rejects any command on
			// this connection whose Transaction property is unset, which is why the later commands
			// are enlisted explicitly.
			oCmdGetTable.ExecuteNonQuery();
			string tableName = output.Value.ToString();
			
			// The table name is concatenated because SQL parameters cannot name a table; for a
			// lookup result of "Notice" this statement deletes from NoticeFiles.
			string sSql = "delete from " + tableName + "Files where bfPID=@PID";
			SqlCommand cmdDelete1 = new SqlCommand(sSql,oConn);
			cmdDelete1.Parameters.Add(new SqlParameter("@PID", SqlDbType.Int,4)).Value = intPID;

			// Both the procedure call and the file delete are enlisted, so both take effect at
			// Commit or neither does after Rollback.
			SqlTransaction tran = oConn.BeginTransaction();
			oCmd.Transaction = tran;
			cmdDelete1.Transaction = tran;

			try
			{
				oCmd.ExecuteNonQuery();
				cmdDelete1.ExecuteNonQuery();
				tran.Commit();
			}
			catch (Exception ex)
			{
				string strErrMsg = ex.Message;
				// A failure is rolled back and rethrown to the caller.
				tran.Rollback();
				// A bare throw rethrows the original exception with its stack trace intact after
				// the rollback.
				throw;
			}
			finally
			{
				// Runs on both the success and failure paths, so the connection is already closed
				// when the return value is read; the value remains in the parameter object after
				// closing.
				oConn.Close();
			}

			return Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
		}

		/// <summary>
		/// Only calls SP_CHECK_PASSWORD and returns its return value; the method itself changes no
		/// data, and the procedure decides what the returned integer means.
		/// </summary>
		public int EditOne(int intPID, int intTableID, string sPassword)
		{
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);
			SqlCommand oCmd = new SqlCommand();

			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_CHECK_PASSWORD";
			oCmd.CommandType = CommandType.StoredProcedure;
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			oCmd.Parameters.Add(new SqlParameter("@PID",        SqlDbType.Int,4)).Value		= intPID;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID",    SqlDbType.Int,4)).Value		= intTableID;
			oCmd.Parameters.Add(new SqlParameter("@PASSWORD",   SqlDbType.VarChar,20)).Value = sPassword;

			oConn.Open();
			// ExecuteNonQuery is enough because only the return value is wanted, not a result set.
			oCmd.ExecuteNonQuery();

			oConn.Close();

			return Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
		}

		/// <summary>
		/// Updates a post through SP_MODIFY_ROW and then its attachments. When bPreserve is false,
		/// all existing file rows for oData.PID are deleted before the new uploads are inserted;
		/// otherwise the uploads are added alongside the old ones. Every step shares one
		/// transaction.
		/// </summary>
		public void Modify(BoardData oData, HttpFileCollection UploadFiles, int intTableID, bool bPreserve)
		{
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);

			// Table 이름을 구한다.
			SqlCommand oCmdGetTable = new SqlCommand();
			oCmdGetTable.Connection = oConn;
			oCmdGetTable.CommandText = "SP_GET_TABLENAME";
			oCmdGetTable.CommandType = CommandType.StoredProcedure;
			oCmdGetTable.Parameters.Add(new SqlParameter("@BBSID", SqlDbType.Int, 4)).Value = intTableID;
			SqlParameter output = new SqlParameter("@TABLENAME", SqlDbType.VarChar, 30);
			output.Direction	= ParameterDirection.Output;
			oCmdGetTable.Parameters.Add(output);

			// Command Object 를 생성해서 Parameter를 SQLServer 에 넘긴다.
			SqlCommand oCmd = new SqlCommand();

			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_MODIFY_ROW";
			oCmd.CommandType = CommandType.StoredProcedure;

			oCmd.Parameters.Add(new SqlParameter("@PID",       SqlDbType.Int, 4)).Value		= oData.PID;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID",   SqlDbType.Int, 4)).Value		= intTableID;
			oCmd.Parameters.Add(new SqlParameter("@SUBJECT",   SqlDbType.VarChar, 100)).Value = oData.Subject;
			oCmd.Parameters.Add(new SqlParameter("@WRITER",    SqlDbType.VarChar, 20)).Value	= oData.Writer;
			oCmd.Parameters.Add(new SqlParameter("@EMAIL",     SqlDbType.VarChar, 40)).Value	= oData.Email;
			oCmd.Parameters.Add(new SqlParameter("@CONTENT",   SqlDbType.Text)).Value			= oData.Content;
			oCmd.Parameters.Add(new SqlParameter("@PASSWORD",  SqlDbType.VarChar, 12)).Value	= oData.Password;
			oCmd.Parameters.Add(new SqlParameter("@USERIP",    SqlDbType.VarChar, 20)).Value	= oData.UserIP;
			// Format goes to the procedure as TinyInt, matching the byte field it comes from.
			oCmd.Parameters.Add(new SqlParameter("@FORMAT",    SqlDbType.TinyInt, 1)).Value		= oData.Format;

			//		Files Table Attach는 뒤에서 . . .
			oConn.Open();
			// Table 이름을 구한다.
			oCmdGetTable.ExecuteNonQuery();
			// Read only after ExecuteNonQuery, because output parameters receive their values when
			// the command completes.
			string tableName = output.Value.ToString();

			// bPreserve이 false 이면 기존 파일을 지우고 추가한다.
			string sSqlDelete = "delete from " + tableName + "Files where bfPID=@PID";

			// Sql문을 만든다.
			string sSqlInsert = "insert into " + tableName + "Files (bfPID,bfFileName,bfSize,bfContent) ";
			sSqlInsert += "VALUES (@PID, @FileName, @Size, @Content)" ;

			// Despite its name, cmdInsert1 holds the DELETE statement; its @PID parameter is added
			// only on the path that runs it.
			SqlCommand cmdInsert1 = new SqlCommand(sSqlDelete, oConn);
			SqlCommand cmdInsert2 = new SqlCommand(sSqlInsert, oConn);

			SqlTransaction tran = oConn.BeginTransaction();
			oCmd.Transaction = tran;
			cmdInsert2.Transaction = tran;		
			cmdInsert1.Transaction = tran;

			try
			{
				// The row update runs first, so a failure there rolls back before any attachment
				// is touched.
				oCmd.ExecuteNonQuery();

				if (!bPreserve)		// bPreserve이 false 이면
				{
					cmdInsert1.Parameters.Add(new SqlParameter("@PID",	  SqlDbType.Int,	4)).Value = oData.PID;
					cmdInsert1.ExecuteNonQuery();
				}

				// Each posted file becomes one row in the Files table, keyed by the post's PID.
				for (int i=0; i < UploadFiles.Count; i ++)
				{
					// Get the posted file
					HttpPostedFile hpf = UploadFiles[i];

					// cut path
					string sFileName = System.IO.Path.GetFileName(hpf.FileName);

					// GetFileName has already reduced the name to its last segment, so
					// C:\docs\a.txt arrives here as a.txt; an empty result means the file input
					// was left blank, and no row is written.
					if (sFileName == "")
						continue;

					// 컨텐츠 길이를 구한다. 
					int nFileLen   = hpf.ContentLength;

					// Create byte array to hold the file content
					byte[] FileByteArray = new byte[nFileLen];

					// Get a reference to the file
					System.IO.Stream oStream = hpf.InputStream;

					// Read in the file
					oStream.Read(FileByteArray, 0, nFileLen);

					// The same command is reused for every file, so its parameters are cleared and
					// rebuilt with that file's values; adding them again without clearing would
					// duplicate the parameter names.
					cmdInsert2.Parameters.Clear();
					cmdInsert2.Parameters.Add( new SqlParameter("@PID",		 SqlDbType.Int,	  4)).Value= oData.PID;
					cmdInsert2.Parameters.Add( new SqlParameter("@FileName", SqlDbType.Char,30)).Value= sFileName;
					// Stores the byte count taken from ContentLength; for example, a 2048-byte
					// upload writes bfSize 2048.
					cmdInsert2.Parameters.Add( new SqlParameter("@Size",     SqlDbType.BigInt		 )).Value= nFileLen;
					cmdInsert2.Parameters.Add( new SqlParameter("@Content",  SqlDbType.Image)).Value= FileByteArray;
		
					cmdInsert2.ExecuteNonQuery();	
				}
				
				// Commit happens only after the row update, the optional delete and every file
				// insert have succeeded.
				tran.Commit();

			}
			catch (Exception ex)
			{
				string strErrMsg = ex.Message;
				// Errors are rethrown after rollback, so the caller knows that the edit
				// failed.
				tran.Rollback();
				throw;
			}
			finally  
			{
				oConn.Close();
			}
		}

		// 답변 컨텐츠 입력
		public int InsertReply(BoardData oData, HttpFileCollection UploadFiles, int intTableID)
		{
			// Inserts a reply through SP_INSERT_REPLY_ROW, passing oData.PID as @PID. It then
			// stores the attachments under the procedure's return value and returns that same
			// value.
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);

			// Table 이름을 구한다.
			SqlCommand oCmdGetTable = new SqlCommand();
			oCmdGetTable.Connection = oConn;
			oCmdGetTable.CommandText = "SP_GET_TABLENAME";
			oCmdGetTable.CommandType = CommandType.StoredProcedure;
			oCmdGetTable.Parameters.Add(new SqlParameter("@BBSID", SqlDbType.Int, 4)).Value = intTableID;
			SqlParameter output = new SqlParameter("@TABLENAME", SqlDbType.VarChar, 30);
			output.Direction	= ParameterDirection.Output;
			oCmdGetTable.Parameters.Add(output);

			// Command Object 를 생성해서 Parameter를 SQLServer 에 넘긴다.
			SqlCommand oCmd = new SqlCommand();

			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_INSERT_REPLY_ROW";
			oCmd.CommandType = CommandType.StoredProcedure;

			// This return value does double duty: it becomes the bfPID of each attachment row and
			// is the method's result.
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			oCmd.Parameters.Add(new SqlParameter("@PID",       SqlDbType.Int, 4)).Value		= oData.PID;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID",   SqlDbType.Int, 4)).Value		= intTableID;
			oCmd.Parameters.Add(new SqlParameter("@SUBJECT",   SqlDbType.VarChar, 100)).Value = oData.Subject;
			oCmd.Parameters.Add(new SqlParameter("@WRITER",    SqlDbType.VarChar, 20)).Value	= oData.Writer;
			oCmd.Parameters.Add(new SqlParameter("@EMAIL",     SqlDbType.VarChar, 40)).Value	= oData.Email;
			oCmd.Parameters.Add(new SqlParameter("@CONTENT",   SqlDbType.Text)).Value			= oData.Content;
			oCmd.Parameters.Add(new SqlParameter("@PASSWORD",  SqlDbType.VarChar, 12)).Value	= oData.Password;
			oCmd.Parameters.Add(new SqlParameter("@USERIP",    SqlDbType.VarChar, 20)).Value	= oData.UserIP;
			oCmd.Parameters.Add(new SqlParameter("@FORMAT",    SqlDbType.TinyInt, 1)).Value		= oData.Format;

			//		Files Table Attach는 뒤에서 . . .
			oConn.Open();
			///<remarks>
			///	Table 이름을 구한다.
			///</remarks> 
			oCmdGetTable.ExecuteNonQuery();

			// Sql문을 만든다.
			string sSqlInsert = "insert into " + output.Value + "Files (bfPID,bfFileName,bfSize,bfContent) ";
			sSqlInsert += "VALUES (@PID, @FileName, @Size, @Content)" ;

			SqlCommand oCmdInsert = new SqlCommand(sSqlInsert, oConn);
			// The transaction begins after the table-name lookup, so it covers only the reply row
			// and the file inserts.
			SqlTransaction tran = oConn.BeginTransaction();
			oCmd.Transaction = tran;
			oCmdInsert.Transaction = tran;

			try
			{
				///<remarks>
				/// SP_INSERT_REPLY_ROW 를 이용하여 Header 정보 업데이트
				///</remarks> 
				oCmd.ExecuteNonQuery();

				///<remarks>
				/// 파일 업로드 처리
				///</remarks>
				for (int i=0; i < UploadFiles.Count; i ++)
				{
					// Get the posted file
					HttpPostedFile hpf = UploadFiles[i];

					// cut path
					string sFileName = System.IO.Path.GetFileName(hpf.FileName);
			
					if (sFileName == "")
						continue;

					// 컨텐츠 길이를 구한다. 
					int nFileLen   = hpf.ContentLength;

					// Create byte array to hold the file content
					byte[] FileByteArray = new byte[nFileLen];

					// Get a reference to the file
					System.IO.Stream oStream = hpf.InputStream;

					// Read in the file
					oStream.Read(FileByteArray, 0, nFileLen);

					oCmdInsert.Parameters.Clear();
					// The return value is filled only once oCmd has run, which is why the loop
					// follows it. For example, if the procedure returns 57, every attachment is
					// stored with bfPID 57.
					oCmdInsert.Parameters.Add( new SqlParameter("@PID",		 SqlDbType.Int,4)).Value= System.Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
					oCmdInsert.Parameters.Add( new SqlParameter("@FileName", SqlDbType.Char,30)).Value= sFileName;
					oCmdInsert.Parameters.Add( new SqlParameter("@Size",	 SqlDbType.BigInt		   )).Value= nFileLen;
					oCmdInsert.Parameters.Add( new SqlParameter("@Content",  SqlDbType.Image   )).Value= FileByteArray;
		
					oCmdInsert.ExecuteNonQuery();	
				}
				// Nothing is committed until the reply row and all file rows are written.
				tran.Commit();

			}
			catch (Exception ex)
			{
				string strErrMsg = ex.Message;
				// On failure the work is rolled back and the exception is rethrown.
				tran.Rollback();
				throw;
			}
			finally 
			{
				oConn.Close();
			}
			/// <remarks>
			/// Page간 이동할 데이터를 담아서 리턴
			/// </remarks>
			return System.Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
		}

		public void AddNew(BoardData oData, HttpFileCollection UploadFiles, int intTableID)
		{
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);

			// Table 이름을 구한다.
			SqlCommand oCmdGetTable = new SqlCommand();
			oCmdGetTable.Connection = oConn;
			oCmdGetTable.CommandText = "SP_GET_TABLENAME";
			oCmdGetTable.CommandType = CommandType.StoredProcedure;
			oCmdGetTable.Parameters.Add(new SqlParameter("@BBSID", SqlDbType.Int, 4)).Value = intTableID;
			SqlParameter output = new SqlParameter("@TABLENAME", SqlDbType.VarChar, 30);
			output.Direction	= ParameterDirection.Output;
			oCmdGetTable.Parameters.Add(output);

			// Command Object 를 생성해서 Parameter를 SQLServer 에 넘긴다.
			SqlCommand oCmd = new SqlCommand();

			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_ADD_ROW";
			oCmd.CommandType = CommandType.StoredProcedure;

			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID",   SqlDbType.Int, 4)).Value		= intTableID;
			oCmd.Parameters.Add(new SqlParameter("@SUBJECT",   SqlDbType.VarChar, 100)).Value = oData.Subject;
			oCmd.Parameters.Add(new SqlParameter("@WRITER",    SqlDbType.VarChar, 20)).Value	= oData.Writer;
			oCmd.Parameters.Add(new SqlParameter("@EMAIL",     SqlDbType.VarChar, 40)).Value	= oData.Email;
			oCmd.Parameters.Add(new SqlParameter("@CONTENT",   SqlDbType.Text)).Value			= oData.Content;
			oCmd.Parameters.Add(new SqlParameter("@PASSWORD",  SqlDbType.VarChar, 12)).Value	= oData.Password;
			oCmd.Parameters.Add(new SqlParameter("@USERIP",    SqlDbType.VarChar, 20)).Value	= oData.UserIP;
			oCmd.Parameters.Add(new SqlParameter("@FORMAT",    SqlDbType.TinyInt, 1)).Value		= oData.Format;

			//		Files Table Attach는 뒤에서 . . .
			oConn.Open();
			// Table 이름을 구한다.
			oCmdGetTable.ExecuteNonQuery();

			// Sql문을 만든다.
			string sSqlInsert = "insert into " + output.Value + "Files (bfPID,bfFileName,bfSize,bfContent) ";
			sSqlInsert += "VALUES (@PID, @FileName, @Size, @Content)" ;

			SqlCommand oCmdInsert = new SqlCommand(sSqlInsert, oConn);
			SqlTransaction tran = oConn.BeginTransaction();

			oCmd.Transaction = tran;

			oCmdInsert.Transaction = tran;

			try
			{
				// Must run before the loop, because each attachment row takes its bfPID from this
				// call's return value.
				oCmd.ExecuteNonQuery();

				for (int i=0; i < UploadFiles.Count; i ++)
				{
					// Get the posted file
					HttpPostedFile hpf = UploadFiles[i];

					// cut path
					string sFileName = System.IO.Path.GetFileName(hpf.FileName);
			
					if (sFileName == "")
						continue;

					// 컨텐츠 길이를 구한다. 
					int nFileLen   = hpf.ContentLength;

					// Create byte array to hold the file content
					byte[] FileByteArray = new byte[nFileLen];

					// Get a reference to the file
					System.IO.Stream oStream = hpf.InputStream;

					// Read in the file
					oStream.Read(FileByteArray, 0, nFileLen);

					oCmdInsert.Parameters.Clear();
					oCmdInsert.Parameters.Add( new SqlParameter("@PID",		 SqlDbType.Int,4)).Value = System.Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
					oCmdInsert.Parameters.Add( new SqlParameter("@FileName", SqlDbType.Char,30)).Value= sFileName;
					oCmdInsert.Parameters.Add( new SqlParameter("@Size",	 SqlDbType.BigInt		   )).Value= nFileLen;
					oCmdInsert.Parameters.Add( new SqlParameter("@Content",  SqlDbType.Image   )).Value= FileByteArray;
		
					oCmdInsert.ExecuteNonQuery();	
				}
				// The new post and its files become visible together at this commit.
				tran.Commit();

			}
			catch (Exception ex)
			{
				string strErrMsg = ex.Message;
				// Errors are rethrown after rollback, so the caller can tell that the post was
				// not saved.
				tran.Rollback();
				throw;
			}
			finally
			{
				oConn.Close();
			}
		}

		/// <summary>
		/// count 돌려주기
		/// </summary>
		public int GetTotalCount(int intTableID)
		{
			// Takes the board's count from SP_GET_TOTAL_COUNT's return value rather than from a
			// result set, so ExecuteNonQuery is enough.
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);

			SqlCommand oCmd = new SqlCommand();
			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_GET_TOTAL_COUNT";
			oCmd.CommandType = CommandType.StoredProcedure;
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID", SqlDbType.Int,4)).Value		= intTableID;

			oConn.Open();
			oCmd.ExecuteNonQuery();
			oConn.Close();

			return Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
		}

		/// <summary>
		/// 조회수 1 증가
		/// </summary>
		public void IncVisted(int intPID, int intTableID)
		{
			// Runs SP_INCREASE_VISTED for post intPID on board intTableID; the counting happens
			// inside the procedure, and nothing is returned.
			string sConnectionString = ConfigurationSettings.AppSettings["connectionString"];

			SqlConnection oConn = new SqlConnection(sConnectionString);

			SqlCommand oCmd = new SqlCommand();
			oCmd.Connection = oConn;
			oCmd.CommandText = "SP_INCREASE_VISTED";
			oCmd.CommandType = CommandType.StoredProcedure;

			oCmd.Parameters.Add(new SqlParameter("@PID",			SqlDbType.Int,4)).Value = intPID;
			oCmd.Parameters.Add(new SqlParameter("@TABLEID",		SqlDbType.Int,4)).Value = intTableID;

			oConn.Open();
			oCmd.ExecuteNonQuery();
			oConn.Close();
		}
	}
}
