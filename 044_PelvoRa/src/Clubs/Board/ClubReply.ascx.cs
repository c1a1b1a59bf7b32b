/*
 * Shows a reply form for a club board post. On first load it checks club authority and keeps the
 * return URL, list parameters and parent id in view state. It also prefills a "[Re]" subject and a
 * hidden, toggleable copy of the original text, and loads the avatar expressions. Each submit
 * button builds a BoardClubData with MakeDbData, stores it and the uploaded files through
 * InsertReply, and redirects.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using PelvoRa.Components;
using PelvoRa.Utilities;
using MyWebLibs.Utilities;

namespace PelvoRa.Clubs.Board
{
	public abstract class ClubReply : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.TextBox txtSubject;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnFormat;
		protected System.Web.UI.WebControls.TextBox txtContent;
		protected System.Web.UI.HtmlControls.HtmlInputFile File1;
		protected System.Web.UI.HtmlControls.HtmlInputFile File2;
		protected System.Web.UI.HtmlControls.HtmlInputFile File3;
		protected System.Web.UI.HtmlControls.HtmlInputFile File4;
		protected System.Web.UI.HtmlControls.HtmlInputFile File5;
		protected System.Web.UI.HtmlControls.HtmlInputFile File6;
		protected System.Web.UI.HtmlControls.HtmlInputFile File7;
		protected System.Web.UI.HtmlControls.HtmlInputFile File8;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnWriteAndList;
		protected System.Web.UI.WebControls.Panel pnlOrg;
		protected System.Web.UI.HtmlControls.HtmlAnchor aOrg;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnWriteAndBefore;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.WebControls.Panel pnlHeader;
		protected System.Web.UI.WebControls.CheckBox chkboxUseAvatar;
		private BoardClubInfo _blInfo;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstAvatarExp;

		private void Page_Load(object sender, System.EventArgs e)
		{
			int boardId, tableId, clubId;
			boardId = CommonMethods.RequestInt(Request.Params["TableId"], -1);
			clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			// Removing the entry first makes the lookup below miss, so the settings are read from
			// the database and cached again on every request.
			RemoveObjectCache("BoardClubTableInfo" + boardId); 
			_blInfo = (BoardClubInfo) GetObjectFromCache ("BoardClubTableInfo" + boardId);
			if (_blInfo == null)
			{
				BoardClubDB bldb = new BoardClubDB();
				_blInfo = bldb.GetBoardInfo(boardId);
				this.SetObjectToCache("BoardClubTableInfo" + boardId, _blInfo , 30);
			}
			pnlHeader.Style["text-align"] = "center";
			switch (this._blInfo.BBSDisplayType) 
			{

				case 0:					
					pnlHeader.Controls.Add(new LiteralControl(this._blInfo.BBSSubject));
					pnlHeader.Style["font-size"] = "16px";
					pnlHeader.Style["font-weight"] = "bold";
					break;
				case 1:
					pnlHeader.Controls.Add(new LiteralControl("<img src='" + this._blInfo.BBSImage + "' />"));
					break;
				case 2:
					pnlHeader.Controls.Add(new LiteralControl(this._blInfo.BBSHtml));
					break;
				default:
					break;
			}
			
			// 여기에 사용자 코드를 배치하여 페이지를 초기화합니다.
			if (!IsPostBack)
			{
				ClubInfo ci = ClubsUtil.GetClubInfo(this,clubId);
				if( !ClubsUtil.CheckUserAuthorityForGongJi(Page.User.Identity.Name, ci, this._blInfo) )
					CommonMethods.PrintMsgBack("클럽 관라자만 사용할 수 있습니다.");
				// Turns ^ into = and $ into &, so "list.aspx?page^2$TableId^5" becomes
				// "list.aspx?page=2&TableId=5"; btnWriteAndBefore reads it later.
				this.ViewState["before"] = CommonMethods.RequestStr(Request.Params["before"],"").Replace("^", "=").Replace("$", "&");
				// Query tail appended to the list link after a reply, e.g.
				// "page=1&TableId=5&clubId=3".
				this.ViewState["genParam"] = "page=" + CommonMethods.RequestStr(Request.Params["page"], "") + "&TableId=" + boardId + "&clubId=" + clubId;
							
				// The parent post id, defaulting to 0, is kept in view state because the submit
				// postback no longer has it in the query.
				int pageid = CommonMethods.RequestInt(Request.Params["pid"],0);
				this.ViewState["pid"] = pageid;
				BoardClubDB bldb = new BoardClubDB();
				SqlDataReader slReader = bldb.GetContent(_blInfo.BBSTable, pageid);
				slReader.Read();
				// Column 3 holds the original text; it is HTML-encoded and its newlines become
				// <br> so it shows as written.
				string org = Server.HtmlEncode(slReader.GetString(3)).Replace("\n", "<br>");
				pnlOrg.Controls.Clear();
				pnlOrg.Controls.Add(new LiteralControl(org));
				pnlOrg.Attributes["style"] = "display:none;";
				// The panel starts hidden, and the anchor toggles it by client id through
				// _BelvoTro_TogleOrg.
				aOrg.Attributes["href"] = "javascript:_BelvoTro_TogleOrg('" + pnlOrg.ClientID + "');";
				txtSubject.Text = "[Re]" + slReader.GetString(1);
				slReader.Close();
				// Multipart encoding is needed for File1..File8 to reach Request.Files.
				Form.Enctype = "multipart/form-data";
				
				AvatarDB avatarDB = new AvatarDB();
				SqlDataReader slReader2 = avatarDB.GetAvatarExpression();
				rdobtnlstAvatarExp.DataSource = slReader2;
				rdobtnlstAvatarExp.DataTextField = "Description";
				rdobtnlstAvatarExp.DataValueField = "ID";
				rdobtnlstAvatarExp.DataBind();
				slReader2.Close();
				// Preselects the first expression so MakeDbData always finds a SelectedItem.
				rdobtnlstAvatarExp.SelectedIndex = 0;
	

			}
			// Registered on every request so the toggle link also works after a postback.
			this.Page.RegisterClientScriptBlock("ClubTogleOrgScript", ClubTogleOrgScript);
		}

		#region Web 양식 디자이너에서 생성한 코드
		string ClubTogleOrgScript = @"
<script language=""javascript"">
		<!--
		function _BelvoTro_TogleOrg(objId) 
		{
			if (document.all[objId].style.display == ""none"") 
			{
				document.all[objId].style.display = """";
			}
			else 
			{
				document.all[objId].style.display = ""none"";
			}
		}
		//-->
		</script>
";

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 디자이너에 의해 이 호출이 필요합니다.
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
			this.btnWriteAndList.ServerClick += new EventHandler(this.btnWriteAndList_ServerClick);
			this.btnWriteAndBefore.ServerClick += new EventHandler(this.btnWriteAndBefore_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// A signed-in user's name and email come from the users table; an anonymous poster gets
		/// empty strings. Parent id, subject, format, content, client IP and avatar choices come
		/// from view state, the form and the request.
		/// </summary>
		private BoardClubData MakeDbData()
		{
			BoardClubData bl = new BoardClubData();

			if (Request.IsAuthenticated)//logged in!!
			{
				UsersDB bl_user = new UsersDB();
				SqlDataReader slReader = bl_user.GetSingleUser(Page.User.Identity.Name);
				slReader.Read();
				bl.UserID      = Page.User.Identity.Name;
				bl.Writer      = slReader["Name"].ToString();
				bl.Email       = slReader["Email"].ToString();
				slReader.Close();
			}
			else
			{
				bl.UserID      = "";
				bl.Writer      = "";
				bl.Email       = "";
			}
			bl.PID         = Convert.ToInt32(this.ViewState["pid"]);
			bl.Subject     = txtSubject.Text;
			bl.Format      = Convert.ToByte(this.rdobtnFormat.SelectedItem.Value);
			bl.Content     = txtContent.Text;
			bl.UserIP      = Request.ServerVariables["REMOTE_ADDR"];
			bl.UseAvatar = this.chkboxUseAvatar.Checked;
			bl.AvatarExpression = Convert.ToByte(this.rdobtnlstAvatarExp.SelectedItem.Value);
			return bl;
		}

		private void btnWriteAndList_ServerClick(object sender, System.EventArgs e)
		{
			BoardClubData bl = this.MakeDbData();
			BoardClubDB bldb = new BoardClubDB();
			bldb.InsertReply(_blInfo.BBSTable, bl, Request.Files);

			// Returns to the list page with the page, board and club from genParam.
			Response.Redirect(GetLink(_blInfo.BBSPageNameList) + "&" + (string) this.ViewState["genParam"]);
		}

		private void btnWriteAndBefore_ServerClick(object sender, System.EventArgs e)
		{
			BoardClubData bl = this.MakeDbData();
			BoardClubDB bldb = new BoardClubDB();

			bldb.InsertReply(_blInfo.BBSTable, bl, Request.Files);
			string before = (string) this.ViewState["before"];
			// The stored return URL is used only when IsLocalUrl accepts it; otherwise the list
			// link is used.
			if (!CommonMethods.IsLocalUrl(before))
				before = GetLink(_blInfo.BBSPageNameList) + "&" + (string) this.ViewState["genParam"];
			Response.Redirect(before);
		}

	}
}
