/*
 * An HTTP handler that streams one stored attachment of a club board post. The query string
 * supplies the PID, Table and FileName keys, plus an optional mode. The handler reads the matching
 * row from the table whose name is Table with "Files" appended, and writes the blfContent bytes to
 * the response.
 */
namespace PelvoRa.Clubs.Board
{
	using System;
	using System.Web;
	using System.Data;
	using System.Configuration;
	using System.Data.SqlClient;
	using MyWebLibs.Utilities;

	public class GetClubImage : IHttpHandler
	{
		public void ProcessRequest(HttpContext context)
		{
			int PID = Convert.ToInt32(context.Request.QueryString["PID"]);
			string tableName = context.Request.QueryString["Table"].ToString();
			string filename = context.Request.QueryString["FileName"].ToString();
			string mode = CommonMethods.RequestStr(context.Request.QueryString["mode"], "");

			SqlConnection connection = new SqlConnection(ConfigurationSettings.AppSettings["ConnectionString"]);
			try
			{
				connection.Open();

				// The table name is spliced into the SQL text, so it is first limited to letters,
				// digits, underscores and dots.
				if ( ! System.Text.RegularExpressions.Regex.IsMatch(tableName, @"^[\w\.]+$") )
					throw new ArgumentException("Invalid table name.");

				string queryString = "SELECT * FROM " + tableName + "Files WHERE blfPID = @PID and blfFileName = @FileName";
				SqlCommand cmd = new SqlCommand(queryString, connection);
				cmd.Parameters.Add(new SqlParameter("@PID", SqlDbType.Int)).Value = PID;
				// The file name is bound as a fixed-length char(30) parameter.
				cmd.Parameters.Add(new SqlParameter("@FileName", SqlDbType.Char, 30)).Value = filename;

				SqlDataReader rd = cmd.ExecuteReader();
				rd.Read();
				// With mode=download, the browser is told to save the bytes under the URL-encoded
				// file name. Otherwise the bytes are written with no content type of their own.
				if ( mode == "download" )
				{
					context.Response.AddHeader("Content-Disposition", 
						"attachment;filename=" + context.Server.UrlEncode(filename));
					context.Response.ContentType = "application/unknown";
					// Only the first blfSize bytes of the stored content are written.
					context.Response.OutputStream.Write((byte[])rd["blfContent"], 0, (int) rd["blfSize"]);
				}
				else 
				{
					context.Response.OutputStream.Write((byte[])rd["blfContent"], 0, (int) rd["blfSize"]);
				}
			}
			catch ( Exception ex )
			{
				string message = ex.Message;
			}
			finally
			{
				connection.Close();
			}

			// The response is ended after the connection has been closed in the finally block.
			context.Response.End();
		}

		public bool IsReusable
		{
			get
			{
				return true;
			}
		}
	}
}
