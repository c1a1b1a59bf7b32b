namespace PelvoRa {
	using System;
	using System.Web.UI.WebControls;

	/// <summary>
	/// Portal module that lists the announcements belonging to its ModuleId.
	/// </summary>
	public abstract class Announcements : PortalModuleControl 
	{
		protected System.Web.UI.WebControls.DataList myDataList;

		/// <summary>
		/// Rebinds on every request, postbacks included.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e) 
		{
			AnnouncementsDB conn = new AnnouncementsDB();
			myDataList.DataSource = conn.GetAnnouncements(ModuleId);
			myDataList.DataBind();
		}

		#region Web Form Designer generated code
		/// <summary>
		/// Init is hooked in the constructor so that InitializeComponent attaches Page_Load before
		/// Load fires.
		/// </summary>
		public Announcements() 
		{
			this.Init += new System.EventHandler(Page_Init);
		}

		private void Page_Init(object sender, System.EventArgs e) 
		{
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			InitializeComponent();
		}

		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

	}
}
