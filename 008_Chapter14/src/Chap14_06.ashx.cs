/*
 * Answers each request with one fixed HTML heading, and lets ASP.NET reuse one handler instance
 * across requests.
 */
using System.Web;

namespace Chapter14
{
	namespace Ex06
	{
		public class HttpHandler1 : IHttpHandler 
		{
			public void ProcessRequest(HttpContext context) 
			{
				context.Response.Write("<H3>Chap14_06.ashx : HTTP 핸들러 테스트</H3>");
			}

			public bool IsReusable 
			{
				get { return true; } 
			}
		}
	}
}
