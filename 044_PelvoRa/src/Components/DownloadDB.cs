/*
 * Backs the download board: it reads categories and recent subjects, and adds, edits, deletes,
 * counts downloads, reviews and votes through stored procedures. Each changing method builds its
 * command with NewCommand and runs it with Execute to get the procedure's return value. It then
 * calls FillDownloadDS, which clears the caller's DownloadDS and reloads it. Uploaded files live
 * in a folder named by the entry id, which UploadFolder maps and creates on demand. Adding saves
 * the file only after the insert has returned that id.
 */
namespace PelvoRa.Components
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;
	using System.IO;
	using System.Web;
	using PelvoRa.TypedDataSet;

	/// <summary>
	/// 자료실: 카테고리(CategoryAspDotNet), 올린 자료(DownloadBoard)와 그 의견(DownloadBoardComment).
	/// 파일은 ~/NewStudy/DownloadBoard/UploadFiles/&lt;dnID&gt;/&lt;파일이름&gt;에 둔다.
	/// 자료를 바꾸는 메서드는 데이터베이스를 고친 뒤 넘겨받은 DownloadDS를 다시 채운다.
	/// </summary>
	public class DownloadDB
	{
		/// <summary>
		/// 카테고리 목록 (테이블 CategoryAspDotNet: anID, anCategory). 첫 행은 "전체"인 뿌리 행이다.
		/// </summary>
		public DataSet CategoryList()
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			// The adapter opens and closes the connection itself during Fill, so it is never
			// opened here.
			SqlDataAdapter myCommand = new SqlDataAdapter("DownloadCategoryList", myConnection);
			myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;

			DataSet myDataSet = new DataSet();
			myCommand.Fill(myDataSet, "CategoryAspDotNet");

			return myDataSet;
		}

		/// <summary>
		/// 최근에 올린 자료 count개 (dnSubject, dnWriterName). 리더를 닫으면 연결도 닫힌다.
		/// </summary>
		public SqlDataReader GetSqlRecentSubject(int count)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand("DownloadGetRecentSubject", myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;

			myCommand.Parameters.Add(new SqlParameter("@Count", SqlDbType.Int)).Value = count;

			myConnection.Open();
			return myCommand.ExecuteReader(CommandBehavior.CloseConnection);
		}

		/// <summary>
		/// 자료실 전체 (새 자료부터)와 의견.
		/// </summary>
		public DownloadDS CreateDownloadDS()
		{
			DownloadDS ds = new DownloadDS();
			FillDownloadDS(ds);
			return ds;
		}

		public void AddNewUpload(DownloadDS ds, HttpPostedFile file, byte category, byte language, string description, string subject, string userName, string effectiveName, byte target)
		{
			// Only the bare file name is stored and used on disk, because the browser may send a
			// full client path.
			string fileName = PostedFileName(file);
			SqlCommand myCommand = NewCommand("DownloadAddNew");
			myCommand.Parameters.Add(new SqlParameter("@dnWriterID", SqlDbType.VarChar, 12)).Value = userName;
			myCommand.Parameters.Add(new SqlParameter("@dnWriterName", SqlDbType.NVarChar, 20)).Value = effectiveName;
			myCommand.Parameters.Add(new SqlParameter("@dnSubject", SqlDbType.NVarChar, 100)).Value = subject;
			myCommand.Parameters.Add(new SqlParameter("@dnDescription", SqlDbType.NText)).Value = description;
			myCommand.Parameters.Add(new SqlParameter("@dnFileName", SqlDbType.NVarChar, 100)).Value = fileName;
			myCommand.Parameters.Add(new SqlParameter("@dnCategory", SqlDbType.TinyInt)).Value = category;
			myCommand.Parameters.Add(new SqlParameter("@dnLanguage", SqlDbType.TinyInt)).Value = language;
			myCommand.Parameters.Add(new SqlParameter("@dnTarget", SqlDbType.TinyInt)).Value = target;
			// The procedure's return value is used as the new entry's id, and that id names the
			// folder the file is saved into. So the insert must run before the file is saved.
			int id = Execute(myCommand);

			file.SaveAs(Path.Combine(UploadFolder(id), fileName));
			FillDownloadDS(ds);
		}

		/// <summary>
		/// 자료를 고친다. 새 파일이 올라왔으면 예전 파일을 지우고 바꾼다.
		/// </summary>
		public void UpdateUpload(int id, DownloadDS ds, HttpPostedFile file, byte category, byte language, string description, string subject, byte target)
		{
			string fileName = null;
			// A null file or a zero-length post keeps the current file. fileName then stays null,
			// and the procedure receives NULL for it.
			if (file != null && file.ContentLength > 0)
			{
				fileName = PostedFileName(file);
				// Deleting the whole folder removes the old file whatever its name was.
				// UploadFolder has just created the folder if it was missing, so the delete finds
				// it. The next UploadFolder call recreates the folder empty for the new file.
				Directory.Delete(UploadFolder(id), true);
				file.SaveAs(Path.Combine(UploadFolder(id), fileName));
			}

			SqlCommand myCommand = NewCommand("DownloadUpdate");
			myCommand.Parameters.Add(new SqlParameter("@dnID", SqlDbType.Int)).Value = id;
			myCommand.Parameters.Add(new SqlParameter("@dnSubject", SqlDbType.NVarChar, 100)).Value = subject;
			myCommand.Parameters.Add(new SqlParameter("@dnDescription", SqlDbType.NText)).Value = description;
			myCommand.Parameters.Add(new SqlParameter("@dnFileName", SqlDbType.NVarChar, 100)).Value = (fileName == null) ? (object)DBNull.Value : fileName;
			myCommand.Parameters.Add(new SqlParameter("@dnCategory", SqlDbType.TinyInt)).Value = category;
			myCommand.Parameters.Add(new SqlParameter("@dnLanguage", SqlDbType.TinyInt)).Value = language;
			myCommand.Parameters.Add(new SqlParameter("@dnTarget", SqlDbType.TinyInt)).Value = target;
			Execute(myCommand);

			FillDownloadDS(ds);
		}

		/// <summary>
		/// 자료와 그 파일을 지운다. 의견이 달린 자료는 지우지 않고 -1을 돌려준다.
		/// </summary>
		public int DeleteUpload(DownloadDS ds, int id)
		{
			SqlCommand myCommand = NewCommand("DownloadDelete");
			myCommand.Parameters.Add(new SqlParameter("@dnID", SqlDbType.Int)).Value = id;
			int result = Execute(myCommand);

			// A result of -1 leaves the entry in place, so its files are kept too. Because
			// UploadFolder creates the folder first, the recursive delete never meets a missing
			// folder.
			if (result != -1)
				Directory.Delete(UploadFolder(id), true);
			FillDownloadDS(ds);
			return result;
		}

		public void IncFileDownload(DownloadDS ds, int id)
		{
			SqlCommand myCommand = NewCommand("DownloadIncDownloadCount");
			myCommand.Parameters.Add(new SqlParameter("@dnID", SqlDbType.Int)).Value = id;
			Execute(myCommand);

			FillDownloadDS(ds);
		}

		public void AddReview(DownloadDS ds, int id, string comment, string userName)
		{
			SqlCommand myCommand = NewCommand("DownloadAddReview");
			myCommand.Parameters.Add(new SqlParameter("@dnID", SqlDbType.Int)).Value = id;
			myCommand.Parameters.Add(new SqlParameter("@dcComment", SqlDbType.NText)).Value = comment;
			myCommand.Parameters.Add(new SqlParameter("@dcWriterName", SqlDbType.NVarChar, 20)).Value = userName;
			Execute(myCommand);

			FillDownloadDS(ds);
		}

		/// <summary>
		/// 평점(1~5)을 하나 더한다: 투표 수가 늘고 평점은 그 평균이 된다.
		/// </summary>
		public void AddVote(DownloadDS ds, int id, string rating, string userName)
		{
			SqlCommand myCommand = NewCommand("DownloadAddVote");
			myCommand.Parameters.Add(new SqlParameter("@dnID", SqlDbType.Int)).Value = id;
			// Convert.ToInt32 turns "4" into 4. A null string becomes 0, and non-numeric text
			// throws FormatException before the command runs.
			myCommand.Parameters.Add(new SqlParameter("@Rating", SqlDbType.Int)).Value = Convert.ToInt32(rating);
			Execute(myCommand);

			FillDownloadDS(ds);
		}

		private void FillDownloadDS(DownloadDS ds)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlDataAdapter myCommand = new SqlDataAdapter("DownloadGetAll", myConnection);
			myCommand.SelectCommand.CommandType = CommandType.StoredProcedure;
			// DownloadGetAll returns two result sets, which the adapter names Table and Table1.
			// These mappings load them into the typed tables for entries and comments.
			myCommand.TableMappings.Add("Table", "DownloadBoard");
			myCommand.TableMappings.Add("Table1", "DownloadBoardComment");

			// Clearing first drops the old rows, so the reload replaces them rather than merging
			// with them.
			ds.Clear();
			myCommand.Fill(ds);
		}

		private SqlCommand NewCommand(string procedure)
		{
			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			SqlCommand myCommand = new SqlCommand(procedure, myConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			// Every command gets this parameter so that Execute can read the procedure's RETURN
			// value by name.
			myCommand.Parameters.Add("RETURN_VALUE", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
			return myCommand;
		}

		// 프로시저를 실행하고 그 리턴 값을 돌려준다.
		private int Execute(SqlCommand myCommand)
		{
			myCommand.Connection.Open();
			myCommand.ExecuteNonQuery();
			myCommand.Connection.Close();
			// The return value is filled in once execution ends, so it can still be read after the
			// connection is closed.
			return Convert.ToInt32(myCommand.Parameters["RETURN_VALUE"].Value);
		}

		// 브라우저가 보낸 경로(C:\...\a.zip)에서 파일 이름만.
		private string PostedFileName(HttpPostedFile file)
		{
			// LastIndexOfAny finds the last slash or backslash. For "C:\docs\a.zip" it gives 7, so
			// the name starts at 8 and is "a.zip". With no separator it returns -1, and the whole
			// name is kept.
			return file.FileName.Substring(file.FileName.LastIndexOfAny(new char[] {'\\', '/'}) + 1);
		}

		// 자료 id의 파일 폴더 (없으면 만든다).
		private string UploadFolder(int id)
		{
			// MapPath resolves the path from the site root; entry 12, for example, maps to the
			// UploadFiles/12 folder. CreateDirectory does nothing when the folder already exists.
			string folder = HttpContext.Current.Server.MapPath("~/NewStudy/DownloadBoard/UploadFiles/" + id);
			Directory.CreateDirectory(folder);
			return folder;
		}
	}
}
