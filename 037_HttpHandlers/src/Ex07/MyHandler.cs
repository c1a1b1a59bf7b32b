/*
 * Answers every request it handles by writing two fixed HTML headings to the response.
 */
using System.Web;

namespace HttpHandlers.Ex07
{
    // HTTP 핸들러의 구성파일
    public class MyHandler : IHttpHandler
    {
        public void ProcessRequest(HttpContext context)
        {
            context.Response.Write("<H2>MyHandler 테스트</H2>");
            context.Response.Write("<H3>구성파일에 확장자 지정해 등록</H3>");           
        }

        public bool IsReusable
        {
            // It has no fields, so one instance can be reused across requests.
            get { return true; }
        }
    }
}
