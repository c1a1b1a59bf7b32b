/*
 * Records a mail receipt by passing the `id` parameter to `SetReception`, skipped when the helper
 * returns the -1 default. The response then ends with no body.
 */
using System.Web;
using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.WebMail
{
	/// <summary>
	/// 메일 수신확인을 기록하는 핸들러
	/// </summary>
	public class SetReceptionCheck : IHttpHandler
	{
		public void ProcessRequest(HttpContext context)
		{
			int id			= CommonMethods.RequestInt(context.Request.Params["id"],-1);
			if(id!=-1)
			{
				WebmailDB webmailDB	= new WebmailDB();
				webmailDB.SetReception(id);
			}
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
