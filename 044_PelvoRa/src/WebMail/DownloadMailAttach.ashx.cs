/*
 * Streams a saved mail attachment back to the browser. The file path is built from the cookie's
 * `UserDir` value, the signed-in user name and only the file-name part of the `savedFile` query
 * value. `IsRelativeSubDir` turns away a cookie directory that is rooted, contains a colon or has
 * a `..` segment, answering 404. The file is sent as an attachment named after the URL-encoded
 * `file` query value.
 */
using System.Web;
using System.IO;

namespace PelvoRa.WebMail
{
	/// <summary>
	/// 메일 첨부파일을 다운로드하는 핸들러
	/// </summary>
	public class DownloadMailAttach : IHttpHandler
	{
		public void ProcessRequest(HttpContext context) 
		{
			string displayFileName		= context.Request.QueryString["file"].ToString();
			// `Path.GetFileName` keeps only the last segment, so `a/../b.txt` becomes `b.txt` and
			// the lookup stays in the `mail_file` folder.
			string savedFileName			= Path.GetFileName(context.Request.QueryString["savedFile"].ToString());
			string userName				= context.User.Identity.Name;
			string userMailDir			= context.Request.Cookies["usersInfo"]["UserDir"].ToString();
			if(!IsRelativeSubDir(userMailDir))
			{
				context.Response.StatusCode	= 404;
				context.Response.End();
				return;
			}
			string filePath				= context.Request.MapPath("/User/UserDir/"+userMailDir+"/"+userName+"/mail_file/"+savedFileName);
			FileInfo fi					= new FileInfo(filePath);
			
			context.Response.AddHeader("Content-Disposition","attachment;filename="+context.Server.UrlEncode(displayFileName));
			context.Response.ContentType	= "application/unknown";
			context.Response.WriteFile(filePath,0,fi.Length);
			context.Response.End();
		}

		private static bool IsRelativeSubDir(string dir)
		{
			// For example, `d1/d2` passes, while `/d1`, `c:d1` and `d1/../d2` fail. `Trim` means a
			// segment written as ` .. ` is also caught.
			if(dir.StartsWith("/") || dir.StartsWith("\\") || dir.IndexOf(':') >= 0)
				return false;
			foreach(string part in dir.Split('/', '\\'))
			{
				if(part.Trim() == "..")
					return false;
			}
			return true;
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
