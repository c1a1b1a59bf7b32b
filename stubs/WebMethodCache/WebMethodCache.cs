// Stands in for ASP.NET's output caching of web methods (WebMethod CacheDuration). Mono's web-service handler sets the
// response's cache policy for such a method (kept on the server, expiring after CacheDuration, varying by SOAPAction,
// Content-type and the request's parameters), but Mono's output cache keeps only the responses of pages marked as
// cached. This HTTP module, built into 052_WebServices and named in its web.config, marks the response of such a
// method as cached, so Mono's OutputCacheModule keeps it and answers the next calls from it until it expires.
using System;
using System.Reflection;
using System.Web;

namespace System.Web.Services.Protocols
{
	public class WebMethodCache : IHttpModule
	{
		public void Init(HttpApplication app)
		{
			app.PostRequestHandlerExecute += new EventHandler(Keep);
		}

		public void Dispose()
		{
		}

		private void Keep(object sender, EventArgs e)
		{
			HttpResponse response = ((HttpApplication)sender).Response;
			// The handler makes a response vary by SOAPAction only for a method with a CacheDuration.
			if (response.Cache.VaryByHeaders["SOAPAction"])
				typeof(HttpResponse).GetProperty("IsCached", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(response, true, null);
		}
	}
}
