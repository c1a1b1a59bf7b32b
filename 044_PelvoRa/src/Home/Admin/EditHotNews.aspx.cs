namespace PelvoRa.Home.Admin
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	public class EditHotNews : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox	txtNewsContent;
		protected System.Web.UI.WebControls.Button btnSave;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			if (!IsPostBack)
			{
				AdminDB adminDB = new AdminDB();
				string newsContent = adminDB.GetGlobalSetting("hotNewsContent");
				txtNewsContent.Text = newsContent;
			}
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			AdminDB adminDB = new AdminDB();
			adminDB.SaveGlobalSetting("hotNewsContent", txtNewsContent.Text);

			Response.Redirect("/");

		}
	}
}
