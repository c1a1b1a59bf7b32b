/*
 * Reads and writes bulletin-board data in SQL Server, mostly through stored procedures plus a few
 * inline statements on a per-board attachment table. Every public method reads the
 * "connectionString" app setting and opens its own SqlConnection, so the class keeps no state
 * between calls. Methods that return a SqlDataReader use CommandBehavior.CloseConnection, so the
 * caller owns the reader and must close it to release the connection. AddNew, Modify, InsertReply
 * and DeleteOne run a row procedure and the attachment statements in one local transaction on the
 * same connection. GetList and GetListWithWhere first run a count procedure and feed its output
 * parameters into a second listing procedure.
 */
using System;
using System.Web;
using System.Data;
using System.Data.SqlClient;

namespace PelvoRa.Components
{
	/*
		Use StoreProcedure
	 */
	public class BoardLactureDB
	{
		/// <summary>
		/// The class has no fields, so an instance carries nothing and the constructor has no setup
		/// to do.
		/// </summary>
		public BoardLactureDB()
		{
		}

		/// <summary>
		/// Builds the bracket-quoted name of a board's attachment table by adding "Files" to the
		/// board table name. Any "]" is doubled so the whole name stays one bracketed identifier:
		/// "Notice" gives "[NoticeFiles]" and "a]b" gives "[a]]bFiles]". A null tableName throws
		/// from Replace before any SQL is built.
		/// </summary>
		private static string FilesTableName(string tableName)
		{
			return "[" + tableName.Replace("]", "]]") + "Files]";
		}

		/// <summary>
		/// Returns an open reader over whatever rows the procedure yields for all boards. The
		/// connection stays open until the caller closes the reader.
		/// </summary>
		public SqlDataReader GetBoardAllInfo()
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("SP_LACTURE_GET_ALL_BOARD_INFO", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;

			//Execute the Command
			myConnection.Open();
			// CloseConnection ties the connection's life to the reader, because this method
			// returns before the rows are read and cannot close the connection itself.
			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);

			return(dr);
		}

		/// <summary>
		/// Looks up a board ID by its subject with a parameterized inline query and returns -1 when
		/// no row comes back.
		/// </summary>
		public int GetBoardIdBySubject(string bbsSubject)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			string sqlCommand = "select BBSID from BBSInfo where BBSSubject=@BBSSubject";
			SqlConnection myConnection = new SqlConnection(connectStr);
			SqlCommand myCommand = new SqlCommand(sqlCommand, myConnection);
			// ADO.NET needs DBNull.Value, not a C# null, to send SQL NULL. A parameter whose Value
			// is null is treated as not supplied and the query fails.
			myCommand.Parameters.Add(new SqlParameter("@BBSSubject", SqlDbType.NVarChar, 50)).Value = (object)bbsSubject ?? DBNull.Value;

			// -1 is the "not found" result. It is returned unchanged when the reader has no rows.
			int boardID = -1;

			myConnection.Open();
			SqlDataReader dr = myCommand.ExecuteReader();
			// Only the first row is read. If several boards share a subject, the query has no
			// ORDER BY, so which ID comes back is up to the server.
			if(dr.Read())
				boardID = dr.GetInt32(0);
			// The reader is closed before the connection because the reader was opened without
			// CloseConnection.
			dr.Close();
			myConnection.Close();

			return(boardID);
		}

		/// <summary>
		/// Returns null when the procedure yields no row; otherwise it copies the first row's
		/// columns into a new BoardLactureInfo.
		/// </summary>
		public BoardLactureInfo GetBoardInfo(int boardId)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("SP_LACTURE_GET_BOARD_INFO", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;

			// The board ID goes as an Int parameter, matching the int argument.
			SqlParameter parameterBoardID = new SqlParameter("@BoardID", SqlDbType.Int);
			parameterBoardID.Value = boardId;
			myCommand.Parameters.Add(parameterBoardID);

			//Execute the Command
			myConnection.Open();
			SqlDataReader dr = myCommand.ExecuteReader();
			// On the empty case both the reader and the connection are closed before the null
			// return, because this reader was opened without CloseConnection.
			if (!dr.Read())
			{
				dr.Close();
				myConnection.Close();
				return(null);
			}
			BoardLactureInfo info = new BoardLactureInfo();
			// Each field is unboxed with a direct cast, so each column's SQL type must match
			// exactly: int, nvarchar/varchar to string, tinyint to byte and bit to bool. A NULL in
			// any of these columns arrives as DBNull and the cast throws.
			info.BBSID = (int)dr["BBSID"];
			info.BBSSubject = (string)dr["BBSSubject"];
			info.BBSTable = (string)dr["BBSTable"];
			info.BBSHtml = (string)dr["BBSHtml"];
			// The cast to byte only works for a tinyint column; a smallint or int would throw.
			info.BBSDisplayType = (byte)dr["BBSDisplayType"];
			info.BBSImage = (string)dr["BBSImage"];
			info.BBSRoles = (string)dr["BBSRoles"];
			info.BBSImageHeadName = (string)dr["BBSImageHeadName"];
			info.BBSCssClassHead = (string)dr["BBSCssClassHead"];
			info.BBSMessage = (string)dr["BBSMessage"];
			info.BBSMsgContent = (string)dr["BBSMsgContent"];
			// The cast to bool requires a bit column.
			info.BBSMsgDisplay = (bool)dr["BBSMsgDisplay"];
			info.BBSType = (byte)dr["BBSType"];
			info.BBSPageNameContent = (string)dr["BBSPageNameContent"];
			info.BBSPageNameEdit = (string)dr["BBSPageNameEdit"];
			info.BBSPageNameList = (string)dr["BBSPageNameList"];
			info.BBSPageNameReply = (string)dr["BBSPageNameReply"];
			info.BBSPageNameWrite = (string)dr["BBSPageNameWrite"];
			// Only the first row is used; further rows are not read.
			dr.Close();
			myConnection.Close();

			return(info);
		}

		/// <summary>
		/// Writes every BoardLactureInfo field back through the update procedure, keyed by BBSID,
		/// and returns the procedure's integer return value.
		/// </summary>
		public int UpdateBBSInfo(BoardLactureInfo blInfo)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("UpdateBBSInfo", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;

			// A ReturnValue-direction parameter receives the procedure's RETURN status. It is
			// filled only after ExecuteNonQuery completes, which is why it is read at the end.
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			// BBSID is sent as @BoardID; the other parameters keep the column sizes given here,
			// such as 50 characters for most NVarChar fields.
			myCommand.Parameters.Add(new SqlParameter("@BoardID", SqlDbType.Int, 4)).Value = blInfo.BBSID;
			myCommand.Parameters.Add(new SqlParameter("@BBSSubject", SqlDbType.NVarChar, 50)).Value = blInfo.BBSSubject;
			myCommand.Parameters.Add(new SqlParameter("@BBSTable", SqlDbType.NVarChar, 50)).Value = blInfo.BBSTable;
			// NText has no size limit set, so the board's HTML is sent whole.
			myCommand.Parameters.Add(new SqlParameter("@BBSHtml", SqlDbType.NText)).Value = blInfo.BBSHtml;
			myCommand.Parameters.Add(new SqlParameter("@BBSDisplayType", SqlDbType.TinyInt)).Value = blInfo.BBSDisplayType;
			myCommand.Parameters.Add(new SqlParameter("@BBSImage", SqlDbType.VarChar, 80)).Value = blInfo.BBSImage;
			myCommand.Parameters.Add(new SqlParameter("@BBSRoles", SqlDbType.NVarChar, 50)).Value = blInfo.BBSRoles;			
			myCommand.Parameters.Add(new SqlParameter("@BBSImageHeadName", SqlDbType.VarChar, 40)).Value = blInfo.BBSImageHeadName;			
			myCommand.Parameters.Add(new SqlParameter("@BBSCssClassHead", SqlDbType.VarChar, 20)).Value = blInfo.BBSCssClassHead;			
			myCommand.Parameters.Add(new SqlParameter("@BBSMessage", SqlDbType.NVarChar, 50)).Value = blInfo.BBSMessage;			
			myCommand.Parameters.Add(new SqlParameter("@BBSMsgContent", SqlDbType.NVarChar, 50)).Value = blInfo.BBSMsgContent;			
			myCommand.Parameters.Add(new SqlParameter("@BBSMsgDisplay", SqlDbType.Bit)).Value = blInfo.BBSMsgDisplay;			
			myCommand.Parameters.Add(new SqlParameter("@BBSType", SqlDbType.TinyInt)).Value = blInfo.BBSType;				
			myCommand.Parameters.Add(new SqlParameter("@BBSPageNameContent", SqlDbType.NVarChar, 50)).Value = blInfo.BBSPageNameContent;			
			myCommand.Parameters.Add(new SqlParameter("@BBSPageNameEdit", SqlDbType.NVarChar, 50)).Value = blInfo.BBSPageNameEdit;			
			myCommand.Parameters.Add(new SqlParameter("@BBSPageNameList", SqlDbType.NVarChar, 50)).Value = blInfo.BBSPageNameList;			
			myCommand.Parameters.Add(new SqlParameter("@BBSPageNameReply", SqlDbType.NVarChar, 50)).Value = blInfo.BBSPageNameReply;			
			myCommand.Parameters.Add(new SqlParameter("@BBSPageNameWrite", SqlDbType.NVarChar, 50)).Value = blInfo.BBSPageNameWrite;			

			//Execute the Command
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();

			// Convert.ToInt32 turns the boxed return value into an int.
			return(Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value));
		}

		/// <summary>
		/// Returns an open reader over the newest entries of the given board table, as picked by
		/// the procedure, which gets the table name and the row count.
		/// </summary>
		public SqlDataReader GetSqlRecentSubject(string tableName, int topCount)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("SP_LACTURE_GET_Recent_List", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;			
			// The count goes as a three-character Char parameter, so the int is sent as text: 10
			// is sent as "10".
			myCommand.Parameters.Add(new SqlParameter("@TopCount", SqlDbType.Char, 3)).Value = topCount;
			
			myConnection.Open();
			//Execute the Command
			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			return(dr);
		}

		/// <summary>
		/// Pages a board table in two steps on one connection. The count procedure takes the page
		/// number and requested row count and returns, through output parameters, a row count that
		/// may be adjusted, an ASC_Count value, the total records and the total pages. The listing
		/// procedure then gets only ASC_Count, the row count and the table name, so the page
		/// position reaches it only through ASC_Count. The returned reader closes the connection
		/// when closed.
		/// </summary>
		public SqlDataReader GetList(string tableName, int intPage, int intRowCount, out int intRecCount, out int intPageCount)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_BOARD_LIST_COUNT", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@PAGE", SqlDbType.Int, 4)).Value = intPage;
			myCommand.Parameters.Add(new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4)).Value = intRowCount;
			// InputOutput lets the count procedure overwrite the row count. The value it hands
			// back, not the caller's, is used in the listing call.
			myCommand.Parameters["@ROW_COUNT"].Direction = ParameterDirection.InputOutput;
			SqlParameter pASCC = new SqlParameter("@ASC_Count", SqlDbType.Int);
			pASCC.Direction=ParameterDirection.Output;
			myCommand.Parameters.Add(pASCC);
			SqlParameter pRecCount = new SqlParameter("@RecCount", SqlDbType.Int);
			pRecCount.Direction=ParameterDirection.Output;
			myCommand.Parameters.Add(pRecCount);
			SqlParameter pPageCount = new SqlParameter("@PageCount", SqlDbType.Int);
			pPageCount.Direction=ParameterDirection.Output;
			myCommand.Parameters.Add(pPageCount);
			// With no size given, the NVarChar parameter is sized from the string value.
			SqlParameter parameterFeedType = new SqlParameter("@TableName", SqlDbType.NVarChar);
			parameterFeedType.Value = tableName;
			myCommand.Parameters.Add(parameterFeedType);


			//Execute the Command
			myConnection.Open();
			// ExecuteNonQuery is enough for the first step because only output parameters are
			// wanted. It also leaves no reader open, so the second command can run on the same
			// connection.
			myCommand.ExecuteNonQuery();
			// Output values are unboxed straight to int, so the procedure must set every output. A
			// NULL output would arrive as DBNull and the cast would throw.
			intRowCount = (int)myCommand.Parameters["@ROW_COUNT"].Value;
			
			int ascCount = (int)pASCC.Value;
			intRecCount = (int)pRecCount.Value;
			intPageCount = (int)pPageCount.Value;

			// The second command reuses the already open connection, and the reader below owns it
			// from here on.
			myCommand = new SqlCommand("SP_LACTURE_BOARD_LIST", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ASC_COUNT", SqlDbType.Int, 4)).Value = ascCount;
			myCommand.Parameters.Add(new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4)).Value = intRowCount;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			return(dr);
		}

		public SqlDataReader GetListWithWhere(string tableName, int intPage, int intRowCount, string where, out int intRecCount, out int intPageCount)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_BOARD_LIST_WITH_WHERE_COUNT", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@PAGE", SqlDbType.Int, 4)).Value = intPage;
			myCommand.Parameters.Add(new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4)).Value = intRowCount;
			myCommand.Parameters["@ROW_COUNT"].Direction = ParameterDirection.InputOutput;
			SqlParameter pASCC = new SqlParameter("@ASC_Count", SqlDbType.Int);
			pASCC.Direction=ParameterDirection.Output;
			myCommand.Parameters.Add(pASCC);
			SqlParameter pRecCount = new SqlParameter("@RecCount", SqlDbType.Int);
			pRecCount.Direction=ParameterDirection.Output;
			myCommand.Parameters.Add(pRecCount);
			SqlParameter pPageCount = new SqlParameter("@PageCount", SqlDbType.Int);
			pPageCount.Direction=ParameterDirection.Output;
			myCommand.Parameters.Add(pPageCount);
			SqlParameter parameterWhereClause = new SqlParameter("@Where", SqlDbType.NVarChar, 200);
			parameterWhereClause.Value = where;
			myCommand.Parameters.Add(parameterWhereClause);
			// The table-name parameter has no size here, unlike in the listing call, so its size
			// comes from the value.
			SqlParameter parameterFeedType = new SqlParameter("@TableName", SqlDbType.NVarChar);
			parameterFeedType.Value = tableName;
			myCommand.Parameters.Add(parameterFeedType);


			//Execute the Command
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			// The adjusted row count replaces the caller's value before the second call, as in
			// GetList.
			intRowCount = (int)myCommand.Parameters["@ROW_COUNT"].Value;
			
			int ascCount = (int)pASCC.Value;
			intRecCount = (int)pRecCount.Value;
			intPageCount = (int)pPageCount.Value;

			// The listing step must receive the same filter as the count step. Otherwise the
			// returned record and page counts would describe a different set of rows.
			myCommand = new SqlCommand("SP_LACTURE_BOARD_LIST_WITH_WHERE", myConnection);

			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ASC_COUNT", SqlDbType.Int, 4)).Value = ascCount;
			myCommand.Parameters.Add(new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4)).Value = intRowCount;
			myCommand.Parameters.Add(new SqlParameter("@WHERE_CLAUSE", SqlDbType.NVarChar, 200)).Value = where;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			return(dr);
		}


		/// <summary>
		/// Returns an open reader over the rows the procedure selects for one group ID in the given
		/// board table; the caller closes it to free the connection.
		/// </summary>
		public SqlDataReader GetListByGroupID(string tableName, int GroupID)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_BOARD_LIST_BY_GroupID", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@GroupID", SqlDbType.Int, 4)).Value = GroupID;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			//Execute the Command
			myConnection.Open();
			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			return(dr);
		}

		/*
		intID:  Here, the parameter is ID, not GroupID, used to retrieve the specific content
		*/
		public SqlDataReader GetContent (string tableName, int intID)
		{
			// Returns an open reader for one entry. The int ID is widened into a BigInt parameter,
			// which holds any int value.
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("SP_LACTURE_GET_CONTENT", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = intID;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			//Execute the Command
			myConnection.Open();
			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			return(dr);
		}

		/// <summary>
		/// Returns an open reader with the procedure's file information for the entry whose ID is
		/// given. Closing the reader closes the connection.
		/// </summary>
		public SqlDataReader GetFileInfo (string tableName, int intID)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("SP_LACTURE_GET_FILEINFO", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = intID;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			//Execute the Command
			myConnection.Open();
			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			return(dr);

		}

		/// <summary>
		/// Adds a new entry with its attachments. The add procedure runs first and its return value
		/// is used as the parent ID (blfPID) of each file row. All of it runs in one transaction,
		/// so a failure leaves neither the entry nor any file row.
		/// </summary>
		public void AddNew(string tableName, BoardLactureData oData, HttpFileCollection UploadFiles)
		{

			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_ADD_ROW", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@SUBJECT", SqlDbType.VarChar, 100)).Value = oData.Subject;
			myCommand.Parameters.Add(new SqlParameter("@WRITER", SqlDbType.NVarChar, 20)).Value = oData.Writer;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.NVarChar, 12)).Value = oData.UserID;
			myCommand.Parameters.Add(new SqlParameter("@EMAIL", SqlDbType.VarChar, 40)).Value = oData.Email;
			myCommand.Parameters.Add(new SqlParameter("@CONTENT", SqlDbType.Text)).Value = oData.Content;
			myCommand.Parameters.Add(new SqlParameter("@PASSWORD", SqlDbType.VarChar, 12)).Value = oData.Password;
			myCommand.Parameters.Add(new SqlParameter("@USERIP", SqlDbType.VarChar, 20)).Value = oData.UserIP;
			myCommand.Parameters.Add(new SqlParameter("@FORMAT", SqlDbType.TinyInt, 1)).Value = oData.Format;
			myCommand.Parameters.Add(new SqlParameter("@UseAvatar", SqlDbType.Bit)).Value = oData.UseAvatar;
			myCommand.Parameters.Add(new SqlParameter("@AvatarExpression", SqlDbType.TinyInt, 1)).Value = oData.AvatarExpression;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			// Upload slots left empty arrive with an empty file name. They are not counted and are
			// skipped again in the insert loop, so @FILECOUNT equals the number of file rows
			// written.
			int fileCount=0;
			for (int i=0; i<UploadFiles.Count; i++)
			{
				HttpPostedFile objFile=UploadFiles[i];
				// Path.GetFileName drops any client-side directory part, for example
				// "C:\docs\a.txt" becomes "a.txt".
				string strFileName = System.IO.Path.GetFileName(objFile.FileName);
				if (strFileName != "")
					fileCount++;
			}
			// The count goes as TinyInt, so it must fit 0 to 255; a larger count fails when the
			// command runs and the catch below rolls back.
			myCommand.Parameters.Add(new SqlParameter("@FILECOUNT", SqlDbType.TinyInt, 1)).Value = fileCount;
			
			myConnection.Open();

			// The insert text is built once with the quoted attachment-table name; only the
			// parameter values change per file.
			string sqlCommand="insert into "+FilesTableName(tableName)+" (blfPID,blfFileName,blfSize,blfContent) ";
			sqlCommand += "VALUES (@ID, @FileName, @Size, @Content)";

			SqlCommand sc=new SqlCommand(sqlCommand, myConnection);
			// The transaction starts after Open. Every command run on this connection must have
			// its Transaction set, or SqlClient refuses to run it while a local transaction is
			// pending.
			SqlTransaction sqltran = myConnection.BeginTransaction();
			myCommand.Transaction=sqltran;
			sc.Transaction=sqltran;
			try 
			{
				// The add procedure must run before the loop because its return value, the new
				// entry ID, is the parent ID of each file row.
				myCommand.ExecuteNonQuery();

				for (int i=0; i<UploadFiles.Count; i++)
				{
					HttpPostedFile objFile=UploadFiles[i];
					string strFileName = System.IO.Path.GetFileName(objFile.FileName);
					if (strFileName == "")
						continue;

					int nContentLength = objFile.ContentLength;
					// The buffer is sized from ContentLength, and Read copies the upload into it
					// for the Image parameter.
					byte[] abytImage = new byte[nContentLength];
					System.IO.Stream fs = objFile.InputStream;
					fs.Read(abytImage, 0, nContentLength);

					// Parameters are cleared each round because the same command is reused; adding
					// the same names again without clearing would give duplicate parameters.
					sc.Parameters.Clear();
					sc.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);
					sc.Parameters.Add(new SqlParameter("@FileName", SqlDbType.Char, 30)).Value = strFileName;
					sc.Parameters.Add(new SqlParameter("@Size", SqlDbType.BigInt)).Value = nContentLength;
					// The whole file goes into one Image parameter, so each attachment is held in
					// memory in full during the insert.
					sc.Parameters.Add(new SqlParameter("@Content", SqlDbType.Image)).Value = abytImage;

					sc.ExecuteNonQuery();

				}
				sqltran.Commit();
			}
			catch(Exception Err)
			{
				string s=Err.Message;
				// Rollback undoes the entry and any file rows already inserted. The bare throw
				// passes the original exception and its stack trace to the caller.
				sqltran.Rollback();
				throw;
			}
			finally
			{
				// The finally block closes the connection on both success and failure.
				myConnection.Close();
			}
		}

		public void Modify(string tableName, BoardLactureData oData, HttpFileCollection UploadFiles, bool bPreserve)
		{

			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_MODIFY_ROW", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			// Updates an existing entry, chosen by oData.ID, and its attachments in one
			// transaction. bPreserve decides whether the old attachments stay, with the new
			// uploads added to them, or are all deleted before the new uploads are inserted.
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = oData.ID;
			myCommand.Parameters.Add(new SqlParameter("@SUBJECT", SqlDbType.VarChar, 100)).Value = oData.Subject;
			myCommand.Parameters.Add(new SqlParameter("@CONTENT", SqlDbType.Text)).Value = oData.Content;
			myCommand.Parameters.Add(new SqlParameter("@USERIP", SqlDbType.VarChar, 20)).Value = oData.UserIP;
			myCommand.Parameters.Add(new SqlParameter("@FORMAT", SqlDbType.TinyInt, 1)).Value = oData.Format;
			myCommand.Parameters.Add(new SqlParameter("@UseAvatar", SqlDbType.Bit)).Value = oData.UseAvatar;
			myCommand.Parameters.Add(new SqlParameter("@AvatarExpression", SqlDbType.TinyInt, 1)).Value = oData.AvatarExpression;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			// Only named uploads are counted here; when bPreserve is true the existing rows are
			// added below.
			int fileCount=0;
			for (int i=0; i<UploadFiles.Count; i++)
			{
				HttpPostedFile objFile=UploadFiles[i];
				string strFileName = System.IO.Path.GetFileName(objFile.FileName);
				if (strFileName != "")
					fileCount++;
			}

			// The ID is a number and goes straight into the text. Existing attachments are counted
			// before the transaction starts, and when bPreserve is true this count is added to the new uploads.
			string sql="select count(*) from " + FilesTableName(tableName) + " where blfPID="+oData.ID.ToString();
			SqlCommand sqlCom=new SqlCommand(sql, myConnection);
			myConnection.Open();
			SqlDataReader dr=sqlCom.ExecuteReader();
			// count(*) always yields exactly one row, so the unchecked Read still puts the reader
			// on a value.
			dr.Read();
			if (bPreserve)
				fileCount += dr.GetInt32(0);  // add the original file count
			// The reader must be closed before BeginTransaction, because the connection cannot
			// start a transaction or run other commands while a reader is open on it.
			dr.Close();
			// Example: two existing files, one new upload and bPreserve true give 3. With
			// bPreserve false the same case gives 1, matching the rows left after the delete.
			myCommand.Parameters.Add(new SqlParameter("@FILECOUNT", SqlDbType.TinyInt, 1)).Value = fileCount;

			

		
			// Both statements share the quoted attachment-table name; the delete removes every
			// file row of this entry.
			string dsql="delete from "+FilesTableName(tableName)+" where blfPID=@ID";
			string sqlCommand="insert into "+FilesTableName(tableName)+" (blfPID,blfFileName,blfSize,blfContent) ";
			sqlCommand += "VALUES (@ID, @FileName, @Size, @Content)";
			SqlCommand dc=new SqlCommand(dsql, myConnection);
			SqlCommand sc=new SqlCommand(sqlCommand, myConnection);
			// The update, delete and inserts all join this transaction, so a failed insert also
			// restores the deleted attachments.
			SqlTransaction sqltran = myConnection.BeginTransaction();
		
			myCommand.Transaction=sqltran;
			sc.Transaction=sqltran;
			dc.Transaction=sqltran;

			try 
			{
				// update blArticleData
				myCommand.ExecuteNonQuery();
				
				// The delete runs after the row update and before the inserts, so only the old
				// files are removed and the new uploads remain.
				if (!bPreserve) {
					// delete all file
					dc.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = oData.ID;;
					dc.ExecuteNonQuery();
				}

				// add the file content
				for (int i=0; i<UploadFiles.Count; i++)
				{
					HttpPostedFile objFile=UploadFiles[i];
					string strFileName = System.IO.Path.GetFileName(objFile.FileName);
					if (strFileName == "")
						continue;

					int nContentLength = objFile.ContentLength;
					byte[] abytImage = new byte[nContentLength];
					System.IO.Stream fs = objFile.InputStream;
					fs.Read(abytImage, 0, nContentLength);

					sc.Parameters.Clear();
					// Unlike AddNew, the parent ID is the known oData.ID, so no return value is
					// needed.
					sc.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = oData.ID;
					sc.Parameters.Add(new SqlParameter("@FileName", SqlDbType.Char, 30)).Value = strFileName;
					sc.Parameters.Add(new SqlParameter("@Size", SqlDbType.BigInt)).Value = nContentLength;
					sc.Parameters.Add(new SqlParameter("@Content", SqlDbType.Image)).Value = abytImage;

					sc.ExecuteNonQuery();

				}
				sqltran.Commit();
			}
			catch(Exception Err)
			{
				string s=Err.Message;
				// Rollback restores the entry, the deleted attachments and any partial inserts
				// before the exception is rethrown.
				sqltran.Rollback();
				throw;
			}
			finally
			{
				myConnection.Close();
			}
		}

		/// <summary>
		/// Inserts a reply to entry oData.ID with its attachments in one transaction. The
		/// procedure's return value is the new reply's ID; it becomes the parent ID of the file
		/// rows and is also the method's result.
		/// </summary>
		public int InsertReply(string tableName, BoardLactureData oData, HttpFileCollection UploadFiles)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("SP_LACTURE_INSERT_REPLY_ROW", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = oData.ID;
			myCommand.Parameters.Add(new SqlParameter("@SUBJECT", SqlDbType.VarChar, 100)).Value = oData.Subject;
			myCommand.Parameters.Add(new SqlParameter("@WRITER", SqlDbType.VarChar, 20)).Value = oData.Writer;
			myCommand.Parameters.Add(new SqlParameter("@EMAIL", SqlDbType.VarChar, 40)).Value = oData.Email;
			myCommand.Parameters.Add(new SqlParameter("@CONTENT", SqlDbType.Text)).Value = oData.Content;
			myCommand.Parameters.Add(new SqlParameter("@UserID", SqlDbType.VarChar, 20)).Value = oData.UserID;
			myCommand.Parameters.Add(new SqlParameter("@USERIP", SqlDbType.VarChar, 20)).Value = oData.UserIP;
			myCommand.Parameters.Add(new SqlParameter("@FORMAT", SqlDbType.TinyInt, 1)).Value = oData.Format;
			myCommand.Parameters.Add(new SqlParameter("@UseAvatar", SqlDbType.Bit)).Value = oData.UseAvatar;
			myCommand.Parameters.Add(new SqlParameter("@AvatarExpression", SqlDbType.TinyInt, 1)).Value = oData.AvatarExpression;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			// Empty upload slots are left out of the count and skipped in the loop, as in AddNew.
			int fileCount=0;
			for (int i=0; i<UploadFiles.Count; i++)
			{
				HttpPostedFile objFile=UploadFiles[i];
				string strFileName = System.IO.Path.GetFileName(objFile.FileName);
				if (strFileName != "")
					fileCount++;
			}
			myCommand.Parameters.Add(new SqlParameter("@FILECOUNT", SqlDbType.TinyInt, 1)).Value = fileCount;
			
			myConnection.Open();

			string sqlCommand="insert into "+FilesTableName(tableName)+" (blfPID,blfFileName,blfSize,blfContent) ";
			sqlCommand += "VALUES (@ID, @FileName, @Size, @Content)";

			SqlCommand sc=new SqlCommand(sqlCommand, myConnection);
			// Both the reply procedure and the file insert are enlisted so they commit or roll
			// back together.
			SqlTransaction sqltran = myConnection.BeginTransaction();
			myCommand.Transaction=sqltran;
			sc.Transaction=sqltran;
			try 
			{
				// The reply row must exist first, because its return value supplies the ID used in
				// each file row.
				myCommand.ExecuteNonQuery();
			
				// add the file content
				for (int i=0; i<UploadFiles.Count; i++)
				{
					HttpPostedFile objFile=UploadFiles[i];
					string strFileName = System.IO.Path.GetFileName(objFile.FileName);
					if (strFileName == "")
						continue;

					int nContentLength = objFile.ContentLength;
					byte[] abytImage = new byte[nContentLength];
					System.IO.Stream fs = objFile.InputStream;
					fs.Read(abytImage, 0, nContentLength);

					sc.Parameters.Clear();
					// The new reply's ID, not oData.ID, links the attachment, because oData.ID is
					// the entry being replied to.
					sc.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);
					sc.Parameters.Add(new SqlParameter("@FileName", SqlDbType.Char, 30)).Value = strFileName;
					sc.Parameters.Add(new SqlParameter("@Size", SqlDbType.BigInt)).Value = nContentLength;
					sc.Parameters.Add(new SqlParameter("@Content", SqlDbType.Image)).Value = abytImage;
					sc.ExecuteNonQuery();

				}
				sqltran.Commit();
			}
			catch(Exception Err)
			{
				string s=Err.Message;
				// On failure nothing of the reply is kept, and the exception goes on to the
				// caller.
				sqltran.Rollback();
				throw;
			}
			finally
			{
				myConnection.Close();
			}

			// The return value is read only after the transaction has committed, so it holds
			// the ID of the stored reply.
			return(Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value));
		}

		/*
		return -1 if there is reply delete
		*/
		public int DeleteOne(string tableName, int intID, int intGroupID)
		{
			// Deletes one entry through the procedure, then that entry's attachment rows, in one
			// transaction. It returns the procedure's return value on success, -1 when the
			// procedure itself returns -1, and -2 when any exception occurs. Exceptions are not
			// rethrown, so callers must check the number.
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_BOARD_DELETE_ONE", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			myCommand.Parameters.Add(new SqlParameter("@FeedID", SqlDbType.Int, 4)).Value = intID;
			myCommand.Parameters.Add(new SqlParameter("@FeedGroupID", SqlDbType.Int, 4)).Value = intGroupID;
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			//Execute the Command
			myConnection.Open();

			// The attachment delete is keyed by the entry ID alone; the group ID only goes to the
			// procedure.
			string dsql="delete from "+FilesTableName(tableName)+" where blfPID=@ID";
			SqlCommand dc=new SqlCommand(dsql, myConnection);
			dc.Parameters.Add(new SqlParameter("@ID", SqlDbType.BigInt)).Value = intID;
			
			SqlTransaction sqltran = myConnection.BeginTransaction();
			myCommand.Transaction=sqltran;
			dc.Transaction=sqltran;
			// The starting value is replaced by the procedure's result or by -2 before any path
			// reaches the final return.
			int result=-1;

			try 
			{
				myCommand.ExecuteNonQuery();
				// The return value is read right after the procedure runs, inside the transaction,
				// to decide whether the attachments are removed.
				result = Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);
				if (result == -1)
				{
					// On -1 the method returns before Commit, and closing a connection with a
					// pending transaction rolls it back, so nothing the procedure did is kept. The
					// finally block still runs, and calling Close again on a closed connection is
					// allowed.
					myConnection.Close();
					return(-1);  // recordset delete occur
				}
				
				// Attachments are deleted only after the procedure accepted the delete, and in the
				// same transaction, so a failure here also undoes the row delete.
				dc.ExecuteNonQuery();
			
				sqltran.Commit();
			}
			catch(Exception Err)
			{
				string s=Err.Message;
				sqltran.Rollback();
				// Every exception becomes -2 after the rollback, including one thrown by Commit.
				result = -2; // base table delete occur
			}
			finally
			{
				myConnection.Close();
			}

			return(result);
		}

		/// <summary>
		/// Increases the visted Value
		/// </summary>
		public void IncVisted(string tableName, int intID)
		{
			// Runs the increment procedure once for the given entry; nothing is returned to the
			// caller.
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_INCREASE_VISTED", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;

			// The int ID is sent as BigInt, as in the other single-entry calls.
			SqlParameter parameterFeedID = new SqlParameter("@ID", SqlDbType.BigInt);
			parameterFeedID.Value = intID;
			myCommand.Parameters.Add(parameterFeedID);
			myCommand.Parameters.Add(new SqlParameter("@TableName", SqlDbType.NVarChar, 50)).Value = tableName;

			//Execute the Command
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		/// <summary>
		/// Stores the settings of one module through the procedure: the board ID, a byte type code
		/// and an open-at-start flag, all keyed by moduleId.
		/// </summary>
		public void SaveFragBoardSetting (int moduleId, int bbsId, byte fragBoardType, bool openWindowAtStart)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_SAVE_FRAG_BOARD_SETTING", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@moduleId", SqlDbType.Int)).Value = moduleId;
			myCommand.Parameters.Add(new SqlParameter("@bbsId", SqlDbType.Int)).Value = bbsId;
			// The type code is a byte sent as TinyInt, so it fits 0 to 255 by its C# type.
			myCommand.Parameters.Add(new SqlParameter("@fragBoardType", SqlDbType.TinyInt)).Value = fragBoardType;
			myCommand.Parameters.Add(new SqlParameter("@openWindowAtStart", SqlDbType.Bit)).Value = openWindowAtStart;

			//Execute the Command
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		/// <summary>
		/// Removes the stored settings of one module through the procedure; it pairs with
		/// SaveFragBoardSetting by moduleId.
		/// </summary>
		public void RemoveFragBoardSetting (int moduleId)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			//Create the command and connection
			SqlCommand myCommand = new SqlCommand("SP_LACTURE_DELETE_FRAG_BOARD_SETTING", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@moduleId", SqlDbType.Int)).Value = moduleId;

			//Execute the Command
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}


		/// <summary>
		/// Returns an open reader with the stored settings of one module; closing it closes the
		/// connection.
		/// </summary>
		public SqlDataReader GetFragBoardSetting (int moduleId)
		{
			string connectStr = System.Configuration.ConfigurationSettings.AppSettings["connectionString"];
			SqlConnection myConnection = new SqlConnection(connectStr);

			SqlCommand myCommand = new SqlCommand("SP_LACTURE_GET_FRAG_BOARD_SETTING", myConnection);
			//Mark it as a stored procedure 
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add(new SqlParameter("@ModuleID", SqlDbType.Int)).Value = moduleId;

			//Execute the Command
			myConnection.Open();
			SqlDataReader dr = myCommand.ExecuteReader(CommandBehavior.CloseConnection);
			return(dr);
		}
	}
}
