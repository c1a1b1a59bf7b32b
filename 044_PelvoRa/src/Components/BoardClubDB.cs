/*
 * Reads and writes the club message boards in SQL Server: board settings, paged and filtered post
 * lists, single posts with their attached files, and new posts, edits, replies and deletions.
 * Every method builds its own SqlConnection from the "connectionString" app setting and needs no
 * shared state or call order. Methods that return a SqlDataReader open it with
 * CommandBehavior.CloseConnection, so the connection stays open until the caller closes the
 * reader. Write methods run the board stored procedure and the statements on the board's "Files"
 * table inside one transaction on one connection. Table names go to procedures as @TableName, and
 * into inline SQL only through QuoteIdentifier.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Web;

namespace PelvoRa.Components {
	/// <summary>
	/// DB 관련 함수
	/// </summary>
	
	public class BoardClubDB {

        /// <summary>
        /// Holds no fields, so one instance can serve any number of calls, and each call opens and
        /// closes its own connection.
        /// </summary>
        public BoardClubDB(){
        }

		// 테이블 이름을 SQL 식별자로 감쌈
		private static string QuoteIdentifier(string name)
		{
			// Puts the name in square brackets and doubles any closing bracket inside it, so
			// "Club]x" becomes "[Club]]x]" and the name cannot end the identifier early. For
			// example, "Club" + "Files" becomes "[ClubFiles]". A null name becomes "[]".
			return "[" + ((name == null) ? "" : name).Replace("]", "]]") + "]";
		}
        
		// 게시판 ID 알아냄
		public int GetBoardIdBySubject(string bbsSubject)
		{
			// The subject goes in as a parameter, so quotes or other symbols in it are matched as
			// plain text.
			string strSql = "select BBSID from ClubsBoardInfo where BBSSubject=@BBSSubject";
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand(strSql, oCon);
			// A null subject is sent as an empty string, because a SqlParameter whose Value is
			// null counts as not supplied and the query would fail.
			oCmd.Parameters.Add("@BBSSubject", SqlDbType.NVarChar).Value = (bbsSubject == null) ? "" : bbsSubject;
			// -1 is returned when no board has this subject.
			int result = -1;

			oCon.Open();
			SqlDataReader resultRdr = oCmd.ExecuteReader();
			// Only the first row is read. If several boards share a subject, whichever row the
			// server returns first wins.
			if(resultRdr.Read())
				result = resultRdr.GetInt32(0);
			// The reader is closed before the connection because it holds the connection while it
			// is open.
			resultRdr.Close();
			oCon.Close();

			return result;
		}
        		
		// 게시판 정보 가져옴
		public BoardClubInfo GetBoardInfo(int boardId)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand("SP_Club_GET_BOARD_INFO", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			SqlParameter oParm = new SqlParameter("@BoardID", SqlDbType.Int);
			oParm.Value = boardId;
			oCmd.Parameters.Add(oParm);
			oCon.Open();
			SqlDataReader infoRdr = oCmd.ExecuteReader();
			// Expects the procedure to return a row for boardId. The column reads below need a
			// current row, and the result of Read is not checked.
			infoRdr.Read();

			BoardClubInfo info = new BoardClubInfo();

			// Each direct cast needs the column to be non-null and of exactly this type. Tinyint
			// columns come back as byte, so DisplayType and Type are cast to byte. A NULL in any
			// column would make its cast throw.
			info.BBSID = (int)infoRdr["ID"];
			info.BBSSubject = (string)infoRdr["Subject"];
			info.BBSTable = (string)infoRdr["TableName"]; // 동영상에 대한 내용(질문 내용, 답변 내용)을 저장할 테이블
			info.BBSHtml = (string)infoRdr["Html"];
			info.BBSDisplayType = (byte)infoRdr["DisplayType"];
			info.BBSImage = (string)infoRdr["Image"];
			info.BBSImageHeadName = (string)infoRdr["ImageHeadName"];
			info.BBSCssClassHead = (string) infoRdr["CssClassHead"];
			info.BBSType = (byte)infoRdr["Type"];
			info.BBSPageNameContent = (string)infoRdr["PageNameContent"];
			info.BBSPageNameEdit = (string)infoRdr["PageNameEdit"];
			info.BBSPageNameList = (string)infoRdr["PageNameList"];
			info.BBSPageNameReply = (string)infoRdr["PageNameReply"];
            info.BBSPageNameWrite = (string)infoRdr["PageNameWrite"];
            // The reader is closed first and the connection after it. Every field has already been
            // copied into info, so the object stays usable after the connection is closed.
            infoRdr.Close();
			oCon.Close();

			return info;
		}

		// 게시판 정보 수정
		public int UpdateBBSInfo(BoardClubInfo blInfo)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand("SP_CLUB_UpdateBoardInfo", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			// The ReturnValue parameter must be added before the call so that the procedure's
			// RETURN value is captured after ExecuteNonQuery.
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			oCmd.Parameters.Add(new SqlParameter("@BoardID", SqlDbType.Int, 4) ).Value = blInfo.BBSID;
			oCmd.Parameters.Add(new SqlParameter("@BBSSubject", SqlDbType.NVarChar, 50) ).Value = blInfo.BBSSubject;
			oCmd.Parameters.Add(new SqlParameter("@BBSTable", SqlDbType.NVarChar, 50) ).Value = blInfo.BBSTable;
			oCmd.Parameters.Add(new SqlParameter("@BBSHtml", SqlDbType.NText) ).Value = blInfo.BBSHtml;
			oCmd.Parameters.Add(new SqlParameter("@BBSDisplayType", SqlDbType.TinyInt) ).Value = blInfo.BBSDisplayType;
			oCmd.Parameters.Add(new SqlParameter("@BBSImage", SqlDbType.VarChar, 80) ).Value = blInfo.BBSImage;
			oCmd.Parameters.Add(new SqlParameter("@BBSImageHeadName", SqlDbType.VarChar, 40) ).Value = blInfo.BBSImageHeadName;
			oCmd.Parameters.Add(new SqlParameter("@BBSCssClassHead", SqlDbType.VarChar, 20) ).Value = blInfo.BBSCssClassHead;
			oCmd.Parameters.Add(new SqlParameter("@BBSType", SqlDbType.TinyInt) ).Value = blInfo.BBSType;
			oCmd.Parameters.Add(new SqlParameter("@BBSPageNameContent", SqlDbType.NVarChar, 50) ).Value = blInfo.BBSPageNameContent;
			oCmd.Parameters.Add(new SqlParameter("@BBSPageNameEdit", SqlDbType.NVarChar, 50) ).Value = blInfo.BBSPageNameEdit;
			oCmd.Parameters.Add(new SqlParameter("@BBSPageNameList", SqlDbType.NVarChar, 50) ).Value = blInfo.BBSPageNameList;
			oCmd.Parameters.Add(new SqlParameter("@BBSPageNameReply", SqlDbType.NVarChar, 50) ).Value = blInfo.BBSPageNameReply;
			oCmd.Parameters.Add(new SqlParameter("@BBSPageNameWrite", SqlDbType.NVarChar, 50) ).Value = blInfo.BBSPageNameWrite;

			oCon.Open();
			oCmd.ExecuteNonQuery();
			oCon.Close();

			// The return parameter keeps its value after the connection closes, so it can be read
			// here. What the number means is decided by SP_CLUB_UpdateBoardInfo.
			return Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
		}

        // 게시물의 제목만 Top n만큼 가져옴
        public SqlDataReader GetSqlRecentSubject(string tableName, int topCount)
        {
            // topCount is an int, so it is joined into the text as digits, and the table name goes
            // through QuoteIdentifier. With "Club" and 5 this gives "select top 5 Subject, Writer,
            // TreeID from [Club] order by LinkID desc", which returns the newest rows by LinkID
            // first.
            String strSql = "select top "+topCount+" Subject, Writer, TreeID from "+QuoteIdentifier(tableName)+" order by LinkID desc";
            SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
            SqlCommand oCmd = new SqlCommand(strSql, oCon);
            oCon.Open();

            // The connection is not closed here. It closes only when the caller closes the
            // returned reader.
            SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection);

            return oReader;
        }

		// 게시판의 목록을 얻어옴
		public SqlDataReader GetList(string tableName, int intPage, int intRowCount, out int intRecCount, out int intPageCount)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// Paging takes two steps on one connection. This procedure computes the page figures
			// through output parameters, and SP_Club_BOARD_LIST then uses them to return the rows.
			SqlCommand oCmd = new SqlCommand("SP_Club_BOARD_LIST_COUNT", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;

			SqlParameter oParm1 = new SqlParameter("@PAGE", SqlDbType.Int, 4);
			oParm1.Value = intPage;
			oCmd.Parameters.Add(oParm1);

			SqlParameter oParm2 = new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4);
			oParm2.Value = intRowCount;
			oCmd.Parameters.Add(oParm2);
			// @ROW_COUNT is InputOutput. The requested rows per page go in, and the procedure can
			// send back a different number for this page, for example fewer rows on the last page.
			oCmd.Parameters["@ROW_COUNT"].Direction = ParameterDirection.InputOutput;

			SqlParameter intAscCount = new SqlParameter("@ASC_Count", SqlDbType.Int);
			intAscCount.Direction = ParameterDirection.Output;
			oCmd.Parameters.Add(intAscCount);

			SqlParameter intRec = new SqlParameter("@RecCount", SqlDbType.Int);
			intRec.Direction = ParameterDirection.Output;
			oCmd.Parameters.Add(intRec);

			SqlParameter intPg = new SqlParameter("@PageCount", SqlDbType.Int);
			intPg.Direction = ParameterDirection.Output;
			oCmd.Parameters.Add(intPg);

			SqlParameter oParm5 = new SqlParameter("@TableName", SqlDbType.NVarChar);
			oParm5.Value = tableName;
			oCmd.Parameters.Add(oParm5);

			// The connection opened here stays open for both commands. It is released only when
			// the reader returned at the end is closed.
			oCon.Open();
			// Output parameters are filled only after the command has finished, which is why
			// ExecuteNonQuery is used and the values are read afterward.
			oCmd.ExecuteNonQuery();
			// intRowCount is a by-value parameter, so the corrected count only feeds the second
			// procedure and never reaches the caller. Only intRecCount and intPageCount go back
			// through out.
			intRowCount = (int)(oCmd.Parameters["@ROW_COUNT"].Value); // 페이지 내에서 실제로 표시된 레코드 수를 저장(변수가 out)
			// @ASC_Count is kept only to pass to SP_Club_BOARD_LIST as @ASC_COUNT. Its meaning is
			// defined by the two procedures.
			int intAscCountPage = (int)(intAscCount.Value);
			intRecCount = (int)(intRec.Value);
			intPageCount = (int)(intPg.Value);

			// oCmd is replaced by the listing command on the same open connection. The first
			// command no longer has a pending result, so this second command can run.
			oCmd = new SqlCommand("SP_Club_BOARD_LIST", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;

			SqlParameter oParm = new SqlParameter("@ASC_COUNT", SqlDbType.Int, 4);
			oParm.Value = intAscCountPage;
			oCmd.Parameters.Add(oParm);

			SqlParameter oParm3 = new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4);
			oParm3.Value = intRowCount;
			oCmd.Parameters.Add(oParm3);

			SqlParameter oParm4 = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParm4.Value = tableName;
			oCmd.Parameters.Add(oParm4);

			// CloseConnection ties the connection's lifetime to the reader the caller receives.
			SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection);

			return oReader;
		}

		// 검색에 해당하는 게시물의 목록을 얻어옴
		public SqlDataReader GetListWithWhere(string tableName, int intPage, int intRowCount, string where, out int intRecCount, out int intPageCount)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// Same two-step paging as GetList, but filtered. The same where text goes to the count
			// procedure as @Where and to the list procedure as @WHERE_CLAUSE, so the counts
			// describe the same rows that are listed.
			SqlCommand oCmd = new SqlCommand("SP_Club_BOARD_LIST_WITH_WHERE_COUNT", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;

			SqlParameter oParm1 = new SqlParameter("@PAGE", SqlDbType.Int, 4);
			oParm1.Value = intPage;
			oCmd.Parameters.Add(oParm1);

			SqlParameter oParm2 = new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4);
			oParm2.Value = intRowCount;
			oCmd.Parameters.Add(oParm2);
			oCmd.Parameters["@ROW_COUNT"].Direction = ParameterDirection.InputOutput;

			SqlParameter intAscCount = new SqlParameter("@ASC_Count", SqlDbType.Int);
			intAscCount.Direction = ParameterDirection.Output;
			oCmd.Parameters.Add(intAscCount);

			SqlParameter intRec = new SqlParameter("@RecCount", SqlDbType.Int);
			intRec.Direction = ParameterDirection.Output;
			oCmd.Parameters.Add(intRec);

			SqlParameter intPg = new SqlParameter("@PageCount", SqlDbType.Int);
			intPg.Direction = ParameterDirection.Output;
			oCmd.Parameters.Add(intPg);

			// The filter is passed to the procedures as text of up to 200 characters. How it is
			// applied is up to the procedures.
			SqlParameter oParm4 = new SqlParameter("@Where", SqlDbType.NVarChar, 200);
			oParm4.Value = where;
			oCmd.Parameters.Add(oParm4);

			SqlParameter oParm5 = new SqlParameter("@TableName", SqlDbType.NVarChar);
			oParm5.Value = tableName;
			oCmd.Parameters.Add(oParm5);

			oCon.Open();
			oCmd.ExecuteNonQuery();
			// As in GetList, the corrected row count is used only for the second call.
			intRowCount = (int)(oCmd.Parameters["@ROW_COUNT"].Value);
			int intAscCountPage = (int)(intAscCount.Value);
			intRecCount = (int)(intRec.Value);
			intPageCount = (int)(intPg.Value);

			oCmd = new SqlCommand("SP_Club_BOARD_LIST_WITH_WHERE", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;

			SqlParameter oParm = new SqlParameter("@ASC_COUNT", SqlDbType.Int, 4);
			oParm.Value = intAscCountPage;
			oCmd.Parameters.Add(oParm);

			SqlParameter oParm3 = new SqlParameter("@ROW_COUNT", SqlDbType.Int, 4);
			oParm3.Value = intRowCount;
			oCmd.Parameters.Add(oParm3);

			SqlParameter oParm6 = new SqlParameter("@WHERE_CLAUSE", SqlDbType.NVarChar, 200);
			// This must be the same string sent to the count procedure. Otherwise the page and
			// record counts returned to the caller would not match the rows.
			oParm6.Value = where;
			oCmd.Parameters.Add(oParm6);
			SqlParameter oParm7 = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParm7.Value = tableName;
			oCmd.Parameters.Add(oParm7);

			SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection);

			return oReader;
		}

		// 본인 게시물 선출
		public SqlDataReader GetListByMid(string tableName, int mid)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// Returns the rows selected by member ID @MID. The caller must close the reader to
			// release the connection.
			SqlCommand oCmd = new SqlCommand("SP_Club_BOARD_LIST_BY_MID", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			
			SqlParameter oParm1 = new SqlParameter("@MID", SqlDbType.Int, 4);
			oParm1.Value = mid;
			oCmd.Parameters.Add(oParm1);

			SqlParameter oParm2 = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParm2.Value = tableName;
			oCmd.Parameters.Add(oParm2);

			oCon.Open();
			SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection);

			return oReader;
		}

		// 게시물 보기
		public SqlDataReader GetContent(string tableName, int intPID)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand("SP_Club_GET_CONTENT", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;

			// intPID is an int but is sent as BigInt, which widens without loss.
			SqlParameter oParm1 = new SqlParameter("@PID", SqlDbType.BigInt);
			oParm1.Value = intPID;
			oCmd.Parameters.Add(oParm1);

			SqlParameter oParm2 = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParm2.Value = tableName;
			oCmd.Parameters.Add(oParm2);

			oCon.Open();
			SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection);

			return oReader;
		}

		// 게시물 보기에서 파일 정보를 얻음
		public SqlDataReader GetFileInfo(string tableName, int intPID)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// Reads the file rows for post @PID. As with the other readers, the connection closes
			// only with the returned reader.
			SqlCommand oCmd = new SqlCommand("SP_Club_GET_FILEINFO", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;

			SqlParameter oParm1 = new SqlParameter("@PID", SqlDbType.BigInt);
			oParm1.Value = intPID;
			oCmd.Parameters.Add(oParm1);

			SqlParameter oParm2 = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParm2.Value = tableName;
			oCmd.Parameters.Add(oParm2);

			oCon.Open();
			SqlDataReader oReader = oCmd.ExecuteReader(CommandBehavior.CloseConnection);

			return oReader;
		}

		// Data tables에 새 레코드를 추가함
		public void AddNew(string tableName, BoardClubData oData, HttpFileCollection UploadFiles)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand("SP_Club_ADD_ROW", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			// The procedure's RETURN value is taken as the new post's PID and links the uploaded
			// files to it.
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			SqlParameter oParm1 = new SqlParameter("@SUBJECT", SqlDbType.VarChar, 100);
			oParm1.Value = oData.Subject;
			oCmd.Parameters.Add(oParm1);
			SqlParameter oParm2 = new SqlParameter("@WRITER", SqlDbType.NVarChar, 20);
			oParm2.Value = oData.Writer;
			oCmd.Parameters.Add(oParm2);
			SqlParameter oParm3 = new SqlParameter("@UserID", SqlDbType.NVarChar, 12);
			oParm3.Value = oData.UserID;
			oCmd.Parameters.Add(oParm3);
			SqlParameter oParm4 = new SqlParameter("@EMAIL", SqlDbType.VarChar, 40);
			oParm4.Value = oData.Email;
			oCmd.Parameters.Add(oParm4);
			SqlParameter oParm5 = new SqlParameter("@CONTENT", SqlDbType.Text);
			oParm5.Value = oData.Content;
			oCmd.Parameters.Add(oParm5);
			SqlParameter oParm6 = new SqlParameter("@PASSWORD", SqlDbType.VarChar, 12);
			oParm6.Value = oData.Password;
			oCmd.Parameters.Add(oParm6);
			SqlParameter oParm7 = new SqlParameter("@USERIP", SqlDbType.VarChar, 20);
			oParm7.Value = oData.UserIP;
			oCmd.Parameters.Add(oParm7);
			SqlParameter oParm8 = new SqlParameter("@FORMAT", SqlDbType.TinyInt, 1);
			oParm8.Value = oData.Format;
			oCmd.Parameters.Add(oParm8);
            SqlParameter uaParam = new SqlParameter("@UseAvatar", SqlDbType.Bit);
			uaParam.Value = oData.UseAvatar;
			oCmd.Parameters.Add( uaParam );
			SqlParameter aeParam = new SqlParameter("@AvatarExpression", SqlDbType.TinyInt, 1);
			aeParam.Value = oData.AvatarExpression;
			oCmd.Parameters.Add( aeParam );

			SqlParameter oParmTable = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParmTable.Value = tableName;
			oCmd.Parameters.Add(oParmTable); // 파일(들)을 저장할(StoredProcedure)하는 테이블 명

			// 파일이 몇 개인지 알기 위해
			int nFileCount = 0;
			// The form can post empty file inputs whose file name is empty, so only entries with a
			// name are counted. For example, three inputs with two files chosen give @FILECOUNT 2.
			for(int i=0; i<UploadFiles.Count ; i++)
			{
				HttpPostedFile upFile = UploadFiles[i];
				// GetFileName removes any client-side folder path, so "C:\docs\a.txt" is stored as
				// "a.txt".
				string strFileName = System.IO.Path.GetFileName(upFile.FileName);

				if(strFileName!="")
					nFileCount++;
			}

			// TinyInt holds 0 to 255, which is the range the file count must fit.
			SqlParameter  oParmFC = new SqlParameter("@FILECOUNT", SqlDbType.TinyInt, 1);
			oParmFC.Value = nFileCount;
			oCmd.Parameters.Add(oParmFC);

			// The connection must be open before BeginTransaction can be called.
			oCon.Open();

			// Data File insert
			string strDataFileSqlCommand = "insert into " + QuoteIdentifier(tableName + "Files") + " (blfPID,blfFileName,blfSize,blfContent) ";
			strDataFileSqlCommand += "VALUES (@PID, @FileName, @Size, @Content)";
			SqlCommand oCmdDataFile = new SqlCommand(strDataFileSqlCommand, oCon);
			// Both commands run on this connection and must have the transaction assigned. A
			// command on a connection with an open local transaction that is not enlisted in it
			// throws.
			SqlTransaction myTrans = oCon.BeginTransaction();

			oCmd.Transaction = myTrans;
			oCmdDataFile.Transaction = myTrans;

			try
			{
				// The post row is inserted first so that RETURN_VALUE holds its PID before any
				// file row refers to it.
				oCmd.ExecuteNonQuery();

				for(int i=0; i<UploadFiles.Count ; i++)
				{
					HttpPostedFile upFile = UploadFiles[i] ;
				
					string strFileName = System.IO.Path.GetFileName(upFile.FileName);

					if(strFileName=="")
					{
						continue;
					}

					// The whole upload is loaded into memory in an array of ContentLength bytes
					// and read from the stream with a single Read call.
					int nDataFileSize = upFile.ContentLength;
					Byte[] oDataFileContent = new Byte[nDataFileSize];
					System.IO.Stream oStream = upFile.InputStream;
					oStream.Read(oDataFileContent, 0, nDataFileSize);

					// The one insert command is reused for every file, so its parameters are
					// cleared before each file's values are added.
					oCmdDataFile.Parameters.Clear();
					// return value -- Convert.ToInt64로 해야만 문제가 없다.
					oCmdDataFile.Parameters.Add(new SqlParameter("@PID", (SqlDbType.BigInt)) ).Value = Convert.ToInt64(oCmd.Parameters["RETURN_VALUE"].Value);
					// The file name is sent as Char(30).
					oCmdDataFile.Parameters.Add(new SqlParameter("@FileName", SqlDbType.Char, 30) ).Value = strFileName;
					oCmdDataFile.Parameters.Add(new SqlParameter("@Size", SqlDbType.BigInt) ).Value = nDataFileSize;
					oCmdDataFile.Parameters.Add(new SqlParameter("@Content", SqlDbType.Image) ).Value = oDataFileContent;
					oCmdDataFile.ExecuteNonQuery();
				}

				
				// Commit happens only after every file row is inserted. Any exception rolls back
				// the post as well, so a post is never saved without its files.
				myTrans.Commit();
			}
			catch(Exception ex)
			{
				string err = ex.Message;
				myTrans.Rollback();
				// The exception is rethrown after the rollback, so the caller still sees the
				// failure.
				throw;
			}
			finally
			{
				// Runs after both commit and rollback, so the connection is closed on either path.
				oCon.Close();			
			}
		}
		
		// Data 테이블을 Update함
		public void Modify(string tableName, BoardClubData oData, HttpFileCollection UploadFiles, bool bPreserve)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand("SP_Club_MODIFY_ROW", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			SqlParameter oParm1 = new SqlParameter("@PID", SqlDbType.BigInt);
			oParm1.Value = oData.PID;
			oCmd.Parameters.Add(oParm1);
			SqlParameter oParm2 = new SqlParameter("@SUBJECT", SqlDbType.VarChar, 100);
			oParm2.Value = oData.Subject;
			oCmd.Parameters.Add(oParm2);
			SqlParameter oParm5 = new SqlParameter("@CONTENT", SqlDbType.Text);
			oParm5.Value = oData.Content;
			oCmd.Parameters.Add(oParm5);
			SqlParameter oParm7 = new SqlParameter("@USERIP", SqlDbType.VarChar, 20);
			oParm7.Value = oData.UserIP;
			oCmd.Parameters.Add(oParm7);
			SqlParameter oParm8 = new SqlParameter("@FORMAT", SqlDbType.TinyInt, 1);
			oParm8.Value = oData.Format;
			oCmd.Parameters.Add(oParm8);
            SqlParameter uaParam = new SqlParameter("@UseAvatar", SqlDbType.Bit);
			uaParam.Value = oData.UseAvatar;
			oCmd.Parameters.Add( uaParam );
			SqlParameter aeParam = new SqlParameter("@AvatarExpression", SqlDbType.TinyInt, 1);
			aeParam.Value = oData.AvatarExpression;
			oCmd.Parameters.Add( aeParam );

			SqlParameter oParmTable = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParmTable.Value = tableName;
			oCmd.Parameters.Add(oParmTable);

			// 파일이 몇 개인지 알기 위해
			int nFileCount = 0;
			for(int i=0; i<UploadFiles.Count ; i++)
			{
				HttpPostedFile upFile = UploadFiles[i];
				string strFileName = System.IO.Path.GetFileName(upFile.FileName);

				if(strFileName!="")
					nFileCount++;
			}

			// Counts the files already stored for this post. The count is used only when they are
			// being kept.
			string strDataFileSqlCommand1 = "select count(*) from " + QuoteIdentifier(tableName + "Files") + " where blfPID=@PID";
			SqlCommand oCmd1File = new SqlCommand(strDataFileSqlCommand1, oCon);
			oCmd1File.Parameters.Add(new SqlParameter("@PID", (SqlDbType.BigInt)) ).Value = oData.PID;
			// The count query runs and its reader is closed before the transaction starts. The
			// connection cannot run another command while a reader is still open on it.
			oCon.Open();
			SqlDataReader oReader1 = oCmd1File.ExecuteReader();
			// count(*) always returns exactly one row, so Read can be called without a check.
			oReader1.Read();
			// 기존 파일을 보존하는 경우 DB에 저장된 파일들까지 셈해서 저장
			if(bPreserve)
				nFileCount += oReader1.GetInt32(0);
			oReader1.Close();
			
			// With bPreserve true, two stored files and one new upload give @FILECOUNT 3. With
			// bPreserve false the stored files are deleted below, so the count is 1.
			SqlParameter  oParmFC = new SqlParameter("@FILECOUNT", SqlDbType.TinyInt, 1);
			oParmFC.Value = nFileCount;
			oCmd.Parameters.Add(oParmFC);

			// Data File delete, insert
			string strDataFileSqlCommand = "delete from " + QuoteIdentifier(tableName + "Files") + " where blfPID=@PID";
			string strDataFileSqlCommandIns = "insert into " + QuoteIdentifier(tableName + "Files") + " (blfPID,blfFileName,blfSize,blfContent) ";
			strDataFileSqlCommandIns += "VALUES (@PID, @FileName, @Size, @Content)";
			SqlCommand oCmdDF = new SqlCommand(strDataFileSqlCommand, oCon);
			SqlCommand oCmdDataFile = new SqlCommand(strDataFileSqlCommandIns, oCon);
			// The procedure, the file delete and the file inserts share one transaction, so an
			// edit either fully applies or leaves the old post and files untouched.
			SqlTransaction myTrans = oCon.BeginTransaction();

			oCmd.Transaction = myTrans;
			oCmdDataFile.Transaction = myTrans;
			oCmdDF.Transaction = myTrans;

			try
			{
				oCmd.ExecuteNonQuery();

				// Old file rows are removed only when they are not being kept. New uploads are
				// added in either case.
				if(!bPreserve)
				{
                    // 원래 있었던 파일들을 지움
					oCmdDF.Parameters.Add(new SqlParameter("@PID", (SqlDbType.BigInt)) ).Value = oData.PID;
					oCmdDF.ExecuteNonQuery();
				}

				// 게시물 정보를 DB에 쓴후(위에 명령문 수행됨)
				// 아래에 파일에 대한 정보를 DB에 쓴다.
				for(int i=0; i<UploadFiles.Count ; i++)
				{
					HttpPostedFile upFile = UploadFiles[i] ;
					string strFileName = System.IO.Path.GetFileName(upFile.FileName);
				
					if(strFileName=="")
					{
						continue;
					}

					int nDataFileSize = upFile.ContentLength;
					Byte[] oDataFileContent = new Byte[nDataFileSize];
					System.IO.Stream oStream = upFile.InputStream;
					oStream.Read(oDataFileContent, 0, nDataFileSize);

					oCmdDataFile.Parameters.Clear();
					// The post already exists, so its own PID from oData links the files, not a
					// procedure return value.
					oCmdDataFile.Parameters.Add(new SqlParameter("@PID", (SqlDbType.BigInt)) ).Value = oData.PID;
					oCmdDataFile.Parameters.Add(new SqlParameter("@FileName", SqlDbType.Char, 30) ).Value = strFileName;
					oCmdDataFile.Parameters.Add(new SqlParameter("@Size", SqlDbType.BigInt) ).Value = nDataFileSize;
					oCmdDataFile.Parameters.Add(new SqlParameter("@Content", SqlDbType.Image) ).Value = oDataFileContent;
					oCmdDataFile.ExecuteNonQuery();
				}
				
				// Commit happens only after the delete and all inserts have succeeded. On an
				// exception, the catch below rolls everything back and rethrows.
				myTrans.Commit();
			}
			catch(Exception ex)
			{
				string err = ex.Message;
				myTrans.Rollback();
				throw;
			}
			finally
			{
				oCon.Close();			
			}
		}

		// 기존 게시물에 대한 댓글을 추가함
		public int InsertReply(string tableName, BoardClubData oData, HttpFileCollection UploadFiles)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand("SP_Club_INSERT_REPLY_ROW", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			// The procedure returns the new reply's PID. It is used for the reply's file rows and
			// is also the method's result.
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			SqlParameter oParm1 = new SqlParameter("@PID", SqlDbType.BigInt);
			oParm1.Value = oData.PID;
			oCmd.Parameters.Add(oParm1);
			SqlParameter oParm2 = new SqlParameter("@SUBJECT", SqlDbType.VarChar, 100);
			oParm2.Value = oData.Subject;
			oCmd.Parameters.Add(oParm2);
			SqlParameter oParm3 = new SqlParameter("@WRITER", SqlDbType.VarChar, 20);
			oParm3.Value = oData.Writer;
			oCmd.Parameters.Add(oParm3);
			SqlParameter oParm4 = new SqlParameter("@EMAIL", SqlDbType.VarChar, 40);
			oParm4.Value = oData.Email;
			oCmd.Parameters.Add(oParm4);
			SqlParameter oParm5 = new SqlParameter("@CONTENT", SqlDbType.Text);
			oParm5.Value = oData.Content;
			oCmd.Parameters.Add(oParm5);
			SqlParameter oParm6 = new SqlParameter("@UserID", SqlDbType.VarChar, 20);
			oParm6.Value = oData.UserID;
			oCmd.Parameters.Add(oParm6);
			SqlParameter oParm8 = new SqlParameter("@USERIP", SqlDbType.VarChar, 20);
			oParm8.Value = oData.UserIP;
			oCmd.Parameters.Add(oParm8);
			SqlParameter oParm9 = new SqlParameter("@FORMAT", SqlDbType.TinyInt, 1);
			oParm9.Value = oData.Format;
			oCmd.Parameters.Add(oParm9);
            SqlParameter uaParam = new SqlParameter("@UseAvatar", SqlDbType.Bit);
			uaParam.Value = oData.UseAvatar;
			oCmd.Parameters.Add( uaParam );
			SqlParameter aeParam = new SqlParameter("@AvatarExpression", SqlDbType.TinyInt, 1);
			aeParam.Value = oData.AvatarExpression;
			oCmd.Parameters.Add( aeParam );

			SqlParameter oParmTable = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParmTable.Value = tableName;
			oCmd.Parameters.Add(oParmTable);

			// 파일이 몇 개인지 알기 위해
			int nFileCount = 0;
			for(int i=0; i<UploadFiles.Count ; i++)
			{
				HttpPostedFile upFile = UploadFiles[i];
				string strFileName = System.IO.Path.GetFileName(upFile.FileName);

				if(strFileName!="")
					nFileCount++;
			}

			SqlParameter  oParmFC = new SqlParameter("@FILECOUNT", SqlDbType.TinyInt, 1);
			oParmFC.Value = nFileCount;
			oCmd.Parameters.Add(oParmFC);

			oCon.Open();

			// Data File insert
			string strDataFileSqlCommand = "insert into " + QuoteIdentifier(tableName + "Files") + " (blfPID,blfFileName,blfSize,blfContent) ";
			strDataFileSqlCommand += "VALUES (@PID, @FileName, @Size, @Content)";
			SqlCommand oCmdDataFile = new SqlCommand(strDataFileSqlCommand, oCon);
			SqlTransaction myTrans = oCon.BeginTransaction();

			oCmd.Transaction = myTrans;
			oCmdDataFile.Transaction = myTrans;

			try
			{
				// The reply row is inserted first so that RETURN_VALUE holds its PID for the file
				// inserts.
				oCmd.ExecuteNonQuery();

				for(int i=0; i<UploadFiles.Count ; i++)
				{
					HttpPostedFile upFile = UploadFiles[i] ;
				
					string strFileName = System.IO.Path.GetFileName(upFile.FileName);

					if(strFileName=="")
					{
						continue;
					}

					int nDataFileSize = upFile.ContentLength;
					Byte[] oDataFileContent = new Byte[nDataFileSize];
					System.IO.Stream oStream = upFile.InputStream;
					oStream.Read(oDataFileContent, 0, nDataFileSize);

					oCmdDataFile.Parameters.Clear();
					// return value -- Convert.ToInt32로 해야만 문제가 없다.
					oCmdDataFile.Parameters.Add(new SqlParameter("@PID", (SqlDbType.BigInt)) ).Value = Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
					oCmdDataFile.Parameters.Add(new SqlParameter("@FileName", SqlDbType.Char, 30) ).Value = strFileName;
					oCmdDataFile.Parameters.Add(new SqlParameter("@Size", SqlDbType.BigInt) ).Value = nDataFileSize;
					oCmdDataFile.Parameters.Add(new SqlParameter("@Content", SqlDbType.Image) ).Value = oDataFileContent;
					oCmdDataFile.ExecuteNonQuery();
				}
				
				myTrans.Commit();
			}
			catch(Exception ex)
			{
				string err = ex.Message;
				myTrans.Rollback();
				throw;
			}
			finally
			{
				oCon.Close();			
			}

			// The return parameter keeps its value after the finally block closes the connection.
			// This line runs only on success, because failures are rethrown.
			return Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);
		}

		// 레코드를 삭제함
		public int DeleteOne(string tableName, int intPID, int intMID)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand oCmd = new SqlCommand("SP_Club_BOARD_DELETE_ONE", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			// The result is -1 when the procedure refuses the delete, -2 when any step throws, and
			// otherwise the procedure's own return value.
			oCmd.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			SqlParameter oParm = new SqlParameter("@FeedPID", SqlDbType.Int, 4);
			oParm.Value = intPID;
			oCmd.Parameters.Add(oParm);
			SqlParameter oParm1 = new SqlParameter("@FeedMID", SqlDbType.Int, 4);
			oParm1.Value = intMID;
			oCmd.Parameters.Add(oParm1);
			SqlParameter oParm2 = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParm2.Value = tableName;
			oCmd.Parameters.Add(oParm2);

			oCon.Open();

			// 파일 삭제 코드...
			string strDataFileSqlCommand = "delete from " + QuoteIdentifier(tableName + "Files") + " where blfPID=@PID";
			SqlCommand oCmdDataFile = new SqlCommand(strDataFileSqlCommand, oCon);
			oCmdDataFile.Parameters.Add(new SqlParameter("@PID", (SqlDbType.BigInt)) ).Value = intPID;

			SqlTransaction myTrans = oCon.BeginTransaction();

			oCmd.Transaction = myTrans;
			oCmdDataFile.Transaction = myTrans;

			// -1 is the starting value and stays the result if the procedure itself returns -1.
			int nReturnVal = -1;

			try
			{
				oCmd.ExecuteNonQuery();
				nReturnVal = Convert.ToInt32(oCmd.Parameters["RETURN_VALUE"].Value);

				if(nReturnVal==-1) // 댓글이 달린 원 게시물일 경우
				{
					// The transaction is never committed here. Closing the connection drops it, so
					// the file rows stay in place. The finally block then calls Close again on the
					// already closed connection.
					oCon.Close();
					return -1;
				}
				// Runs only when the procedure did not return -1, so a refused post keeps its
				// files.
				oCmdDataFile.ExecuteNonQuery();
				myTrans.Commit();
			}
			catch(Exception ex)
			{
				string err = ex.Message;
				myTrans.Rollback();
				// Unlike the insert and update methods, the exception is not rethrown. The caller
				// gets -2 after the rollback.
				nReturnVal = -2;
			}
			finally
			{	
				oCon.Close();
			}

			return nReturnVal;
		}

		// 읽은 횟수 증가
		public void IncVisted(string tableName, int intPID)
		{
			SqlConnection oCon = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// A single procedure call with no transaction, because there is only one statement.
			SqlCommand oCmd = new SqlCommand("SP_Club_INCREASE_VISTED", oCon);
			oCmd.CommandType = CommandType.StoredProcedure;
			SqlParameter oParm1 = new SqlParameter("@PID", SqlDbType.BigInt);
			oParm1.Value = intPID;
			oCmd.Parameters.Add(oParm1);

			SqlParameter oParm2 = new SqlParameter("@TableName", SqlDbType.NVarChar, 50);
			oParm2.Value = tableName;
			oCmd.Parameters.Add(oParm2);

			oCon.Open();
			
			// The procedure is given only the post ID and table name. How the count is increased
			// is decided by SP_Club_INCREASE_VISTED.
			oCmd.ExecuteNonQuery();
			oCon.Close();
		}
	}
}
