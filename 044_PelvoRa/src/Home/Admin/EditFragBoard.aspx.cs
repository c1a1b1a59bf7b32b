/*
 * Admin page for one module's fragment-board setting: which board it shows, a display type index
 * and an open-window-at-start flag. On first load it fills the board dropdown from all boards. It
 * then reads the stored setting for the module named by the mId query value and preselects the
 * controls to match; with no stored setting, the type defaults to the first option. Save writes
 * the choices back and Remove deletes the setting. Both then drop the cache entry named by mcKey
 * so the module rebuilds its output, and only Save redirects to the site root.
 */
namespace PelvoRa.Home.Admin
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using MyWebLibs.Utilities;
	using PelvoRa.Components;

	public class EditFragBoard : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstFragBoardType;
		protected System.Web.UI.WebControls.CheckBox chkboxOpenWindowAtStart;
		protected System.Web.UI.WebControls.Button btnSave;
		protected System.Web.UI.WebControls.Button btnRemoveSetting;
		protected System.Web.UI.WebControls.DropDownList drpdnlstBoardSelect;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			if (!IsPostBack)
			{
				// The dropdown must be bound before the stored setting is applied, because
				// selecting the saved board searches the bound items by value.
				drpdnlstBoardSelect.DataSource = CtrateBoareInfoList();
				drpdnlstBoardSelect.DataTextField = "BBSSubject";
				drpdnlstBoardSelect.DataValueField = "BBSID";
				drpdnlstBoardSelect.DataBind();

				// -1 is passed as the default when mId is absent or unreadable, and the same mId
				// is read again by both button handlers.
				int mId = CommonMethods.RequestInt(Request.QueryString["mId"], -1);
				BoardLactureDB bl = new BoardLactureDB();
				System.Data.SqlClient.SqlDataReader dataReader = bl.GetFragBoardSetting( mId );

				if (dataReader.Read())
				{
					// The stored type is a byte used directly as the radio list index, so type 0
					// selects the first option; Save stores SelectedIndex back, so the two stay in
					// step.
					int k = (byte)dataReader["fragBoardType"];
					rdobtnlstFragBoardType.SelectedIndex = k;

					chkboxOpenWindowAtStart.Checked = (bool)dataReader["openWindowAtStart"];

					// List item values are text, so the stored board id is compared as a string; a
					// bbsId of 7 selects the item whose value is "7".
					drpdnlstBoardSelect.Items.FindByValue(dataReader["bbsId"].ToString()).Selected = true;
				}
				else
				{
					rdobtnlstFragBoardType.SelectedIndex = 0;
				}
			}
		}

		private System.Collections.ICollection CtrateBoareInfoList()
		{
			// Copies each board's id and subject from the reader into an in-memory table; the
			// column names must match the DataTextField and DataValueField set in Page_Load.
			DataTable dTable = new DataTable();
			dTable.Columns.Add(new DataColumn("BBSID", typeof(int)));
			dTable.Columns.Add(new DataColumn("BBSSubject", typeof(string)));

			DataRow dRow;
			BoardLactureDB bl = new BoardLactureDB();
			System.Data.SqlClient.SqlDataReader dataReader = bl.GetBoardAllInfo();

			while (dataReader.Read())
			{
				dRow = dTable.NewRow();
				dRow[0] = dataReader["BBSID"];
				dRow[1] = dataReader["BBSSubject"];

				dTable.Rows.Add(dRow);
			}

			DataView dataView = new DataView(dTable);
			return dataView;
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
			this.btnRemoveSetting.Click += new System.EventHandler(this.btnRemoveSetting_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			int moduleId = CommonMethods.RequestInt(Request.QueryString["mId"], -1);
			string mcKey = CommonMethods.RequestStr(Request.QueryString["mcKey"], "");

			// The selected value is the BBSID bound in Page_Load, parsed back to an int.
			int bbsId = int.Parse(drpdnlstBoardSelect.SelectedItem.Value);

			BoardLactureDB bl = new BoardLactureDB();
			bl.SaveFragBoardSetting(moduleId, bbsId, (byte)rdobtnlstFragBoardType.SelectedIndex, chkboxOpenWindowAtStart.Checked);

			// Removing the module's cached output makes the new setting show on the next request.
			Page.Cache.Remove(mcKey);
			Response.Redirect("/");
		}

		private void btnRemoveSetting_Click(object sender, System.EventArgs e)
		{
			int moduleId = CommonMethods.RequestInt(Request.QueryString["mId"], -1);
			string mcKey = CommonMethods.RequestStr(Request.QueryString["mcKey"], "");
			
			BoardLactureDB bl = new BoardLactureDB();
			bl.RemoveFragBoardSetting( moduleId );

			// Unlike Save, there is no redirect here, so the page simply posts back with its
			// controls as they were.
			Page.Cache.Remove(mcKey);
		}
	}
}
