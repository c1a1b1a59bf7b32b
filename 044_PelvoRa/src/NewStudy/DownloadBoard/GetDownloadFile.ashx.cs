/*
 * Sends a stored download-board file to the browser as an attachment and counts the download. The
 * record id and file name come from the query string. DownloadDB.IncFileDownload first updates the
 * count in a typed DataSet cached here for 30 minutes. The file is then read from the UploadFiles
 * folder, inside a subfolder named after the id.
 */
namespace PelvoRa.NewStudy.DownloadBoard
{
	using System;
	using System.Web;
	using System.Web.Caching;
	using System.Web.SessionState;
	using System.IO;
		
	public class GetDownloadFile : IHttpHandler
	{
		#region IHttpHandler 멤버
		public bool IsReusable
		{
			get{return true;}
		}
		
		public void ProcessRequest(HttpContext context)
		{
			int nFile = Convert.ToInt32( context.Request.QueryString["id"] );
			string nsFile = Path.GetFileName( context.Request.QueryString["file"].ToString() );
		
			PelvoRa.Components.DownloadDB downloadDB = new PelvoRa.Components.DownloadDB();
			PelvoRa.TypedDataSet.DownloadDS downloadDS =(PelvoRa.TypedDataSet.DownloadDS)context.Cache["__ObjDownloadDS"];
			if (downloadDS ==null){
				downloadDS = downloadDB.CreateDownloadDS();
				context.Cache.Insert("__ObjDownloadDS",downloadDS,null,System.DateTime.Now.AddMinutes(30),System.TimeSpan.Zero,CacheItemPriority.High,null);
			}
			downloadDB.IncFileDownload(downloadDS, nFile);
		
			string nsPath = context.Request.MapPath("/NewStudy/DownloadBoard/UploadFiles/") + nFile + @"/" + nsFile;
			FileInfo fi = new FileInfo(nsPath);

			// The name is URL-encoded for the Content-Disposition header, and the whole file is
			// written from offset 0 to its length.
			context.Response.AddHeader("Content-Disposition","attachment;filename=" + context.Server.UrlEncode(nsFile) );
			context.Response.ContentType ="application/unknown";
			context.Response.WriteFile( nsPath , 0 , fi.Length );
			context.Response.End();
		}
		#endregion
	}
}
