/*
 * Serves the write form of a lecture board. Board settings are read from the cache, or loaded and
 * cached, under the same key format that MainFragment uses. On first load it checks write access,
 * switches the form to multipart so the file inputs upload, and fills the avatar expression list.
 * On submit it checks access again and builds the post from the logged-in user's record, or from
 * blanks for anonymous users. It hands the post and all uploaded files to AddNew, then redirects
 * to the list page.
 */
using System;
using System.ComponentModel;
using System.Data.SqlClient;
using PelvoRa.Components;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;

namespace PelvoRa.NewStudy.Lacture
{
	public abstract class Write : PortalModuleControlEx
	{
		#region Web Form 디자이너에서 생성한 컨트롤입니다.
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
		#endregion

		private BoardLactureInfo _blInfo;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 파라메터에서 Boarder Id를 가져온다.
			int tableId = CommonMethods.RequestInt (Request.Params ["TableId"], -1);

			// 캐심처리 정보를 이용해서 정보를 보여준다.
			_blInfo = (BoardLactureInfo) GetObjectFromCache ("BoardLactureTableInfo" + tableId);

			if (_blInfo == null)
			{
				BoardLactureDB b = new BoardLactureDB ();
				_blInfo = b.GetBoardInfo (tableId);
				SetObjectToCache ("BoardLactureTableInfo" + tableId, _blInfo, 30);
			}

			// 처음 로들시에 데이터를 로드한다.
			if (!IsPostBack)
			{
				// 글쓰기 권한이 있는지 확인 
				bool isAccess = HasWriteAccess ();

				if (!isAccess)
					CommonMethods.PrintMsgBack("관리자만 사용할 수 있습니다.");

				// 글 작성 방식을 지정한다.
				Form.Enctype = "multipart/form-data";

				// 아바타 표정 목록을 로드한다.
				AvatarDB adb = new AvatarDB();

				// The reader is consumed by DataBind before it is closed. Selecting index 0 gives
				// the list a chosen item, which the submit handler reads for an authenticated
				// user.
				SqlDataReader dbr = adb.GetAvatarExpression ();

				rdobtnlstAvatarExp.DataSource = dbr;
				rdobtnlstAvatarExp.DataTextField = "Description";
				rdobtnlstAvatarExp.DataValueField = "ID";
				rdobtnlstAvatarExp.DataBind ();
				dbr.Close ();
				rdobtnlstAvatarExp.SelectedIndex = 0;
			}

			// Runs on every request, postbacks included.
			CommonMethods.SetFocus (txtSubject);

			// 타이틀 바 디자인
			pnlHeader.Style ["text-align"] = "center";

			// The header controls are added on every request because dynamically added controls
			// are not rebuilt from view state. A type of 0 gives bold 16px text, 1 gives an img
			// tag, and 2 gives raw HTML. Any other value leaves the header empty but still
			// centered.
			switch (_blInfo.BBSDisplayType)
			{
				case 0:
					// Text
					pnlHeader.Controls.Add (new LiteralControl (_blInfo.BBSSubject));

					pnlHeader.Style ["font-size"] = "16px";
					pnlHeader.Style ["font-weight"] = "bold";
					break;
				case 1:
					// 이미지
					pnlHeader.Controls.Add (new LiteralControl ("<img src='" + _blInfo.BBSImage + "' />"));
					break;
				case 2:
					// Html
					pnlHeader.Controls.Add (new LiteralControl (_blInfo.BBSHtml));
					break;
			}
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에서 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		디자이너 지원에 필요한 메서드입니다.
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{ 
			this.btnWrite.ServerClick += new System.EventHandler (this.btnWrite_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// Grants access when the user is in one of the board's roles, or when BBSType is 0. For
		/// example, BBSType 1 for a user outside the roles returns false.
		/// </summary>
		private bool HasWriteAccess ()
		{
			if (PortalSecurity.IsInRoles (_blInfo.BBSRoles))
				return true;

			return _blInfo.BBSType == 0;
		}

		/// <summary>
		/// The access check is repeated here because a postback can reach this handler without
		/// passing through the first-load check.
		/// </summary>
		private void btnWrite_ServerClick (object sender, System.EventArgs e)
		{
			// 글쓰기 권한이 있는지 확인 
			if (!HasWriteAccess ())
			{
				CommonMethods.PrintMsgBack("관리자만 사용할 수 있습니다.");
				return;
			}

			// The required field validators must pass before anything is saved.
			if (Page.IsValid)
			{
				// 1. 데이터 구조체를 이용해서 입력된 데이터를 가져온다.
				BoardLactureData bblData = new BoardLactureData ();

				if (Request.IsAuthenticated)
				{
					UsersDB udb = new UsersDB ();
					// The user's name and email come from the first row returned for the login
					// name.
					SqlDataReader dbr = udb.GetSingleUser (this.Page.User.Identity.Name);
					dbr.Read ();

					bblData.UserID = this.Page.User.Identity.Name;
					bblData.Writer = dbr ["Name"].ToString ();
					bblData.Email = dbr ["Email"].ToString ();
					dbr.Close ();
					bblData.UseAvatar = chkboxUseAvatar.Checked;
					// The selected expression's ID value is stored as a byte.
					bblData.AvatarExpression = Convert.ToByte (rdobtnlstAvatarExp.SelectedItem.Value);
				}
				else
				{
					// Anonymous posts carry empty user fields and no avatar.
					bblData.UserID = "";
					bblData.Writer = "";
					bblData.Email = "";
					bblData.UseAvatar = false;
					bblData.AvatarExpression = 0;
				}

				bblData.Subject = txtSubject.Text;
				// The chosen format's value is stored as a byte.
				bblData.Format = Convert.ToByte (rdobtnFormat.SelectedItem.Value);
				bblData.Content = txtContent.Text;
				bblData.Password = "";
				bblData.UserIP = Request.ServerVariables ["REMOTE_ADDR"];

				// 파일 업로드를 지원하기 위해서 업로드 된 파일들을 가져온다.
				HttpFileCollection hfc = Request.Files;

				// 2. BBS 풀에 입력한다.
				BoardLactureDB bbldb = new BoardLactureDB ();
				// Every posted file input is passed along, together with the board's table name.
				bbldb.AddNew (_blInfo.BBSTable, bblData, hfc);

				// 3. 목록 페이지로 돌린다.
				Response.Redirect (GetLink (_blInfo.BBSPageNameList));

			}
		}
	}
}
