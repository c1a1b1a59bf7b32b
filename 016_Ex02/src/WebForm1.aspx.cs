using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Ex02
{
	/// <summary>
	/// Summary description for WebForm1.
	/// </summary>
	public class WebForm1 : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			Response.Write("Global.asax Test");
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			// InitializeComponent must run before base.OnInit, which raises Init; otherwise
			// WebForm1_Init would be attached too late and never logged.
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Unload += new System.EventHandler(this.WebForm1_Unload);
			this.Load += new System.EventHandler(this.Page_Load);
			this.Init += new System.EventHandler(this.WebForm1_Init);
			this.PreRender += new System.EventHandler(this.WebForm1_PreRender);
		}
		#endregion

		/// <summary>
		/// Unload fires after the page has been rendered, so this handler can only log, not write
		/// to Response.
		/// </summary>
		private void WebForm1_Unload(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "WebForm1_Unload");
		}

		private void WebForm1_PreRender(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "WebForm1_PreRender");
		}

		private void WebForm1_Init(object sender, System.EventArgs e)
		{
			Log.WriteLog("global.aspx test", "WebForm1_Init");
		}

	}
}
