/*
 * Hooks the ASP.NET application and session lifecycle events. Every handler here is empty, so the
 * application adds no behaviour at start, at end, per session or per request.
 */
namespace ADayOfDotNet
{
	using System;
	using System.Web;
	using System.Web.SessionState;


	/// <summary>
	/// Summary description for Global.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		protected void Application_Start(Object sender, EventArgs e)
		{

		}
 
		protected void Session_Start(Object sender, EventArgs e)
		{

		}

		/// <summary>
		/// Runs before each request is processed. It does nothing here.
		/// </summary>
		protected void Application_BeginRequest(Object sender, EventArgs e)
		{

		}

		protected void Application_EndRequest(Object sender, EventArgs e)
		{

		}

		protected void Session_End(Object sender, EventArgs e)
		{

		}

		protected void Application_End(Object sender, EventArgs e)
		{
		}
	}
}
