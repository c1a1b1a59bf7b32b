/*
 * Renders a club board's post-writing form and stores the submitted post, with its file
 * attachments, in that board's table. Each request loads the board's settings, from cache or from
 * the database, into _blInfo. The first request also checks the user's right to post and fills the
 * avatar expression list. A valid submit builds a BoardClubData from the form and the user's
 * account, passes it with the uploaded files to BoardClubDB.AddNew, and redirects to the board's
 * list page.
 */
namespace PelvoRa.Clubs.Board
{
	using System;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using PelvoRa.Components;
	using MyWebLibs.Utilities;
	
	public abstract class ClubWrite : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.TextBox txtSubject;
		protected System.Web.UI.WebControls.TextBox txtContent;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnFormat;
		protected System.Web.UI.HtmlControls.HtmlInputFile File2;
		protected System.Web.UI.HtmlControls.HtmlInputFile File3;
		protected System.Web.UI.HtmlControls.HtmlInputFile File4;
		protected System.Web.UI.HtmlControls.HtmlInputFile File5;
		protected System.Web.UI.HtmlControls.HtmlInputFile File6;
		protected System.Web.UI.HtmlControls.HtmlInputFile File7;
		protected System.Web.UI.HtmlControls.HtmlInputFile File8;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnWrite;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.HtmlControls.HtmlInputFile File1;
		protected System.Web.UI.WebControls.Panel pnlHeader;
		protected System.Web.UI.WebControls.CheckBox chkboxUseAvatar;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstAvatarExp;

		/// <summary>
		/// Loaded in Page_Load on every request, including postbacks, because the write handler
		/// runs after Load and reads BBSTable, BBSID and BBSPageNameList from it.
		/// </summary>
		private BoardClubInfo _blInfo;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 해당 클럽의 게시판의 스킨이나 각종 정보를 불러온다.
            int boardId = CommonMethods.RequestInt(Request.Params["TableId"], -1);
			int clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			
			// The cache key is "BoardClubTableInfo" plus the board id; ClubMangement removes the
			// same keys after editing a club's boards, so the next request reloads fresh settings
			// from BoardClubDB.
			_blInfo = (BoardClubInfo) GetObjectFromCache("BoardClubTableInfo" + boardId);
			if ( _blInfo == null )
			{
				BoardClubDB db = new BoardClubDB();
				_blInfo = db.GetBoardInfo(boardId);
				SetObjectToCache("BoardClubTableInfo" + boardId, _blInfo, 30);
			}

			// Authority, encoding and the avatar list are set up only on the first request. View
			// state keeps the list items and the form encoding across postbacks.
			if ( !IsPostBack )
			{
				ClubInfo clubInfo = ClubsUtil.GetClubInfo(this, clubId);

				if ( ! ClubsUtil.CheckUserAuthorityForGongJi(Page.User.Identity.Name, clubInfo, _blInfo) ) 
					CommonMethods.PrintMsgBack("클럽 관리자만 사용할 수 있습니다.");

				// Multipart encoding is required for the File1 to File8 inputs to arrive in
				// Request.Files on submit.
				Form.Enctype = "multipart/form-data";

				// 아바타 표현과 미사용
				AvatarDB db = new AvatarDB();
				SqlDataReader reader = db.GetAvatarExpression();
				rdobtnlstAvatarExp.DataSource = reader;
				rdobtnlstAvatarExp.DataTextField = "Description";
				rdobtnlstAvatarExp.DataValueField = "ID";
				rdobtnlstAvatarExp.DataBind();
				// The reader is closed only after DataBind has read every row from it.
				reader.Close();
				// Preselecting the first expression ensures SelectedItem is set when the write
				// handler converts its value to a byte.
				rdobtnlstAvatarExp.SelectedIndex = 0;
            }

			CommonMethods.SetFocus(txtSubject);

			// Controls added to the header are not kept in view state, so the header is rebuilt on
			// every request, postbacks included.
			pnlHeader.Style["text-align"] = "center";
			// 아래는 해당 게시판의 속성에서 맟게 각각 자기네 스킨을 설정하는 부분이다.
			switch( _blInfo.BBSDisplayType )
			{
				// Display type 0 shows the board subject as bold 16px text, 1 shows BBSImage as an
				// image, and 2 inserts BBSHtml as it is. Any other value leaves the header empty.
				case 0 : // 게시판 이름
					pnlHeader.Controls.Add( new	LiteralControl (_blInfo.BBSSubject) );
					pnlHeader.Style["font-size"] = "16px";
					pnlHeader.Style["font-weight"] = "bold";
					break;
				case 1 : // 이미지 선택
					pnlHeader.Controls.Add( new	LiteralControl ("<img src='" + _blInfo.BBSImage + "' />") );
					break;
				case 2 : // HTML 입력
					pnlHeader.Controls.Add( new	LiteralControl (_blInfo.BBSHtml) );
					break;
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
			this.btnWrite.ServerClick += new System.EventHandler(this.btnWrite_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnWrite_ServerClick(object sender, System.EventArgs e)
		{
			// Both RequiredFieldValidators must pass; otherwise nothing is saved and the form is
			// shown again.
			if ( Page.IsValid ) 
			{
				BoardClubData data = new BoardClubData();

				if ( Request.IsAuthenticated )
				{
					UsersDB usersDb = new UsersDB();
					SqlDataReader usersReader = usersDb.GetSingleUser(Page.User.Identity.Name);
					// The user's row is read once for the display name and email, and then the
					// reader is closed.
					usersReader.Read();

					data.UserID			= Page.User.Identity.Name;
					data.Writer			= usersReader["Name"].ToString();
					data.Email			= usersReader["Email"].ToString();
					usersReader.Close();
					data.UseAvatar		= chkboxUseAvatar.Checked;
					data.AvatarExpression = Convert.ToByte(rdobtnlstAvatarExp.SelectedItem.Value);
				}
				else
				{
					// Anonymous posts carry empty identity fields, and avatar use is turned off.
					data.UserID			= "";
					data.Writer			= "";
					data.Email			= "";
					data.UseAvatar		= false;
					data.AvatarExpression = 0;
				}
				data.Subject		= txtSubject.Text;
				// The format list must have a selected item, because its value is converted to a
				// byte.
				data.Format         = Convert.ToByte(rdobtnFormat.SelectedItem.Value);
				data.Content		= txtContent.Text;
				data.Password       = "";
				data.UserIP			= Request.ServerVariables["REMOTE_ADDR"];

				HttpFileCollection posted = Request.Files;
				BoardClubDB		db = new BoardClubDB();
				// AddNew receives the board's table name and the whole posted file collection.
				db.AddNew(_blInfo.BBSTable, data, posted);

				// 저장이 끝났으니 본 게시판으로, 이때 클럽아이디를 파라메터로 전달
                int clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
				// After the redirect, the list page gets the same TableId and clubId parameters
				// that this form was opened with.
				Response.Redirect(GetLink(_blInfo.BBSPageNameList) + "&TableId=" + 
					_blInfo.BBSID + "&clubId=" + clubId);
			}
		}
	}
}
