/*
 * Lets a signed-in user create a new club. The first request fills the club category list. The
 * submit handler passes the name, category, public type, the current user's name and the
 * introduction to ClubsDB.CreateNewClub. Its return code chooses an error message or swaps the
 * input panel for a success panel, from which the user can go back to the club main page.
 */
namespace PelvoRa.Clubs
{
	using System;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using PelvoRa.Components;
	using MyWebLibs.Utilities;
	
	public abstract class ClubCreate : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.DropDownList drpdnlstClass;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstPublicType;
		protected System.Web.UI.WebControls.TextBox txtClubName;
		protected System.Web.UI.WebControls.TextBox txtIntro;
		protected System.Web.UI.WebControls.Button btnCancel;
		protected System.Web.UI.WebControls.PlaceHolder placehdrInput;
		protected System.Web.UI.WebControls.PlaceHolder placehdrSuccessMessage;
		protected System.Web.UI.WebControls.Button btnToClubMain;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.WebControls.Button btnSubmit;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// The category list is bound only once, and view state keeps its items and selection
			// for the submit postback.
			if ( ! IsPostBack )
			{
				ClubsDB db = new ClubsDB();
				SqlDataReader reader = db.GetClubsClass();
				drpdnlstClass.DataSource = reader;
				drpdnlstClass.DataTextField = "Name";
				drpdnlstClass.DataValueField = "ID";
				drpdnlstClass.DataBind();
				// The reader is closed only after DataBind has consumed it.
				reader.Close();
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
			this.btnToClubMain.Click += new System.EventHandler(this.btnToClubMain_Click);
			this.btnSubmit.Click += new System.EventHandler(this.btnSubmit_Click);
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnSubmit_Click(object sender, System.EventArgs e)
		{
			ClubsDB db = new ClubsDB();
			// The public type is saved as the radio list's selected index, so the order of the
			// items in the markup decides the stored number. For example, the third option is
			// stored as 2.
			int clubId = db.CreateNewClub(
				txtClubName.Text,
				Convert.ToInt32(drpdnlstClass.SelectedItem.Value),
				(byte)rdobtnlstPublicType.SelectedIndex,
                Page.User.Identity.Name, 
				txtIntro.Text);
			// -1 means a club with the same name already exists, and -2 means creation failed. Any
			// other value is treated as the new club's id.
			switch ( clubId )
			{
				case -1 : // 동일한 이름을 가진 클럽이 이전에 존제할 경우
					CommonMethods.PrintMsgBack("동일한 이름의 클럽이 이미 존제합니다.");
					break;
				case -2	: // 클럽 생성에 실패한 경우
					CommonMethods.PrintMsgBack("클럽 생성에 실패했습니다.");
					break;
				default : // 클럽 생성에 성공한 경우
					// Success leaves the page in place and only toggles the two placeholders,
					// which shows the success message with the button back to the club main page.
					placehdrInput.Visible = false;
					placehdrSuccessMessage.Visible = true;
					break;
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Cancel and the success panel's button both go to the page that GetLink resolves for
			// "클럽메인".
			Response.Redirect(GetLink("클럽메인"));
		}

		private void btnToClubMain_Click(object sender, System.EventArgs e)
		{
			Response.Redirect(GetLink("클럽메인"));
		}

	}
}
