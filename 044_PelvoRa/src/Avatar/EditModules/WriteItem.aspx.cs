/*
 * Web form for adding an avatar item. On the first request it fills the position,
 * dependent-position and category lists from AvatarDB and records a return address in view state.
 * On the update click it reads the form and passes the values and both file inputs to
 * AvatarDB.AddItem, then redirects to that address. The click therefore relies on the first load
 * having stored the address.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;

using PelvoRa.Components;

namespace PelvoRa.Avatar.EditModules
{
	public class WriteItem : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox txtItemName;
		protected System.Web.UI.WebControls.LinkButton lnkbtnUpdate;
		protected System.Web.UI.WebControls.CheckBoxList chkboxlstDependPosition;
		protected System.Web.UI.WebControls.DropDownList drpdnlstCategory;
		protected System.Web.UI.WebControls.TextBox txtCost;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstSex;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstFrontLayerPos;
		protected System.Web.UI.WebControls.CheckBox chkboxBackImage;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected System.Web.UI.WebControls.RegularExpressionValidator RegularExpressionValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator4;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstBackLayerPos;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileFrontImage;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileBackImage;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator5;
		protected System.Web.UI.WebControls.TextBox txtThumbnailImage;
		protected System.Web.UI.WebControls.DropDownList drpdnlstPosition;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Binding only on the first request keeps the user's selections. Rebinding on postback
			// would reset them before the click handler reads them.
			if (!IsPostBack)
			{
				// Enable form posting file.
				CommonMethods.GetForm(this).Enctype = "multipart/form-data";

				AvatarDB avatardb = new AvatarDB();
			
				drpdnlstPosition.DataSource = avatardb.GetPositions();
				drpdnlstPosition.DataTextField = "Description";
				drpdnlstPosition.DataValueField = "PositionID";
				drpdnlstPosition.DataBind();
				

				chkboxlstDependPosition.DataSource = avatardb.GetPositions();
				chkboxlstDependPosition.DataTextField = "Description";
				chkboxlstDependPosition.DataValueField = "PositionID";
				chkboxlstDependPosition.DataBind();

			
				drpdnlstCategory.DataSource = avatardb.GetCategory();
				drpdnlstCategory.DataTextField = "Subject";
				drpdnlstCategory.DataValueField = "ID";
				drpdnlstCategory.DataBind();
			
				// Only the referrer's path is kept, so its query string is dropped. With no
				// referrer, such as on a direct visit, the page returns to itself. View state is
				// used because on postback the referrer would be this page.
				ViewState["ReturnUri"] = (Request.UrlReferrer != null) ? Request.UrlReferrer.AbsolutePath : Request.Url.AbsolutePath;
			}
		}

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			// The handlers are attached here, before the Load and click events are raised.
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.lnkbtnUpdate.Click += new System.EventHandler(this.lnkbtnUpdate_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}

		private void lnkbtnUpdate_Click(object sender, System.EventArgs e)
		{
			int itemPositionID = int.Parse(drpdnlstPosition.SelectedItem.Value);
			int CategoryID = int.Parse(drpdnlstCategory.SelectedItem.Value);
			// A blank cost becomes 0 so the Convert.ToInt32 call below succeeds. Other non-numeric
			// text still throws there.
			if (txtCost.Text.Trim() == "")
				txtCost.Text = "0";
			AvatarDB avatardb = new AvatarDB();
			// Sex and layer positions are passed as list indexes, so the order of the list items
			// fixes the values, and -1 means nothing is selected. All dependent-position items are
			// passed, and AddItem reads which ones are selected.
			int intItemID = avatardb.AddItem(
				txtItemName.Text
				, Convert.ToInt32(drpdnlstPosition.SelectedItem.Value)
				, chkboxlstDependPosition.Items
				, Convert.ToInt32(drpdnlstCategory.SelectedItem.Value)
				, Convert.ToInt32(txtCost.Text)
				, txtThumbnailImage.Text
				, rdobtnlstSex.SelectedIndex
				, fileFrontImage
				, rdobtnlstFrontLayerPos.SelectedIndex 
				, fileBackImage
				, rdobtnlstBackLayerPos.SelectedIndex );

			// Redirect ends the response, so nothing runs after it.
			Response.Redirect(ViewState["ReturnUri"].ToString());
		}
	}
}
