/*
 * Answers each request with one fixed HTML heading; IsReusable returns true, since the handler
 * keeps no per-request state.
 */
using System.Web;

namespace HttpHandlers
{
    public class HandlerTest : IHttpHandler
    {
        public void ProcessRequest(HttpContext context)
        {
            context.Response.Write("<H1>HttpHandler Test.</H1>");
        }

        public bool IsReusable
        {
            get { return true; }
        }
    }
}
