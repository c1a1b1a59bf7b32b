namespace PelvoRa {
	using System;
	using System.Data.SqlClient;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	/// Portal module that shows the contacts belonging to its ModuleId in a grid.
	/// </summary>
	public abstract class Contacts : PortalModuleControl 
	{
		protected System.Web.UI.WebControls.DataGrid myDataGrid;

		/// <summary>
		/// Rebinds on every request, postbacks included.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e) 
		{
			ContactsDB conn = new ContactsDB();
			myDataGrid.DataSource = conn.GetContacts(ModuleId);
			myDataGrid.DataBind();
		}

		#region Web Form Designer generated code
		/// <summary>
		/// Init is hooked in the constructor so that InitializeComponent attaches Page_Load before
		/// Load fires.
		/// </summary>
		public Contacts() 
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
