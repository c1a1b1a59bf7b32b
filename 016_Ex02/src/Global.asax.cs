/*
 * Logs each application, session and request event it handles through Log.WriteLog, always under
 * the same log name, so the log file shows the order in which ASP.NET raises them. Handlers named
 * Application_* and Session_* are bound by ASP.NET's name-based wiring, while ten other events are
 * subscribed explicitly in InitializeComponent. No handler touches the request or response, and
 * the only state they share is the log file.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;

namespace Ex02
{
	/// <summary>
	/// Summary description for Global.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		public Global()
		{
			// Subscribes the explicitly wired handlers. ASP.NET can create several instances of
			// this class, and each one subscribes its own handlers and later logs its own
			// Disposed.
			InitializeComponent();
		}

		protected void Application_Start(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Application_Start");
		}
		
		protected void Session_Start(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Session_Start");
		}

		protected void Application_BeginRequest(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Application_BeginRequest");
		}

		protected void Application_EndRequest(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Application_EndRequest");
		}
		protected void Application_AuthenticateRequest(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Application_AuthenticateRequest");
		}

		/// <summary>
		/// Logs only that an error occurred. The exception is neither read nor cleared, so it still
		/// goes on to the default error handling.
		/// </summary>
		protected void Application_Error(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Application_Error");
		}

		/// <summary>
		/// Raised only when session state is kept in process, so with other session modes this
		/// entry never appears.
		/// </summary>
		protected void Session_End(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Session_End");
		}

		protected void Application_End(Object sender, EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Application_End");
		}

		#region Web Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.PreRequestHandlerExecute += new System.EventHandler(this.Global_PreRequestHandlerExecute);
			this.ResolveRequestCache += new System.EventHandler(this.Global_ResolveRequestCache);
			this.AuthorizeRequest += new System.EventHandler(this.Global_AuthorizeRequest);
			this.PreSendRequestHeaders += new System.EventHandler(this.Global_PreSendRequestHeaders);
			this.AcquireRequestState += new System.EventHandler(this.Global_AcquireRequestState);
			this.Disposed += new System.EventHandler(this.Global_Disposed);
			this.PreSendRequestContent += new System.EventHandler(this.Global_PreSendRequestContent);
			this.UpdateRequestCache += new System.EventHandler(this.Global_UpdateRequestCache);
			this.ReleaseRequestState += new System.EventHandler(this.Global_ReleaseRequestState);
			this.PostRequestHandlerExecute += new System.EventHandler(this.Global_PostRequestHandlerExecute);
		}
		#endregion

		/// <summary>
		/// AcquireRequestState comes after authorization in the pipeline, so by this entry session
		/// state is available to the page.
		/// </summary>
		private void Global_AcquireRequestState(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_AcquireRequestState");
		}

		private void Global_AuthorizeRequest(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_AuthorizeRequest");
		}

		private void Global_Disposed(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_Disposed");
		}

		private void Global_PostRequestHandlerExecute(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_PostRequestHandlerExecute");
		}

		private void Global_PreRequestHandlerExecute(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_PreRequestHandlerExecute");
		}

		private void Global_PreSendRequestContent(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_PreSendRequestContent");
		}

		private void Global_PreSendRequestHeaders(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_PreSendRequestHeaders");
		}

		private void Global_ReleaseRequestState(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_ReleaseRequestState");
		}

		private void Global_ResolveRequestCache(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_ResolveRequestCache");
		}

		private void Global_UpdateRequestCache(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "Global_UpdateRequestCache");
		}

	}
}
