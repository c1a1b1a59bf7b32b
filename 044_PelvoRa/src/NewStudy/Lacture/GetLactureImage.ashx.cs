/*
 * Writes one file stored in a database table to the response, found by post id and file name from
 * the query string. The table name is the Table parameter with "Files" appended. With
 * mode=download the bytes go out as an attachment. Otherwise they are written with no added
 * headers, which suits the image links that GetLactureHTMLContent builds. Errors in the query are
 * caught, and the response is ended in every case.
 */
namespace PelvoRa.NewStudy.Lacture
{
	using System;
	using System.Web;
	using System.Web.SessionState;
	using System.Data;
	using System.Data.SqlClient;
	using System.Configuration;
	using MyWebLibs.Utilities;

	public class GetLactureImage : IHttpHandler
	{
		#region IHttpHandler 멤버
		public bool IsReusable
		{
			get{return true;}
		}
		
		public void ProcessRequest(HttpContext context)
		{
			int id = Convert.ToInt32(context.Request.QueryString["ID"]);
			string table = context.Request.QueryString["Table"].ToString();
			string fileName = context.Request.QueryString["FileName"].ToString();
			string queryMode = CommonMethods.RequestStr(context.Request.QueryString["mode"],"");

			SqlConnection sqlconn = new SqlConnection(ConfigurationSettings.AppSettings["ConnectionString"]);
			try{
				sqlconn.Open();
				// Closing brackets in the table name are doubled so the name stays inside the
				// bracketed identifier.
				string query_string = "SELECT * FROM ["+ table.Replace("]", "]]") +"Files] WHERE blfPID = @ID and blfFileName = @FileName";
				SqlCommand sqlcmd = new SqlCommand(query_string,sqlconn);
				// 파라미터
				sqlcmd.Parameters.Add(new SqlParameter("@ID",SqlDbType.Int)).Value=id;
				// The file name is bound as a fixed-length Char(30) parameter.
				sqlcmd.Parameters.Add(new SqlParameter("@FileName",SqlDbType.Char,30)).Value=fileName;					
				SqlDataReader sqldr = sqlcmd.ExecuteReader();
				sqldr.Read();

				if(queryMode=="download"){
					context.Response.AddHeader("Content-Disposition","attachment;filename=" + context.Server.UrlEncode(fileName) );
					context.Response.ContentType ="application/unknown";
					// blfSize sets how many bytes of the blfContent array are written.
					context.Response.OutputStream.Write( ((byte[])sqldr["blfContent"]) ,0 ,((int)sqldr["blfSize"]) );
				}
				else
					context.Response.OutputStream.Write( ((byte[])sqldr["blfContent"]) ,0 ,((int)sqldr["blfSize"]) );
			}
			catch(Exception ex){
				string ddd = ex.Message;
			}
			finally{
				sqlconn.Close();
			}
			context.Response.End();
		}
		#endregion
	}
}
