/*
 * Edits an existing club board post. Page_Load rereads the board settings for TableId, builds the
 * header from them and, on the first request only, checks the user's authority, fills the form
 * from the stored post and keeps pid, the return URL and list parameters in ViewState. Either
 * submit button rebuilds the post from the form through MakeDbData, saves it along with any
 * uploaded files, and redirects to the board list or to the saved return URL.
 */
namespace PelvoRa.Clubs.Board
{
	using System;
	using System.Data;
	using MyWebLibs.ServerControls;
	using MyWebLibs.Utilities;
	using System.Text;
	using MyWebLibs.Properties;
	using System.Data.SqlClient;
	using PelvoRa.Components;
	using System.Web.UI.WebControls;
	using System.Web.UI;


	/// <summary>
	///		ClubEdit에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ClubEdit : PortalModuleControlEx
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
		protected System.Web.UI.HtmlControls.HtmlInputButton btnWriteAndBefore;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.WebControls.CheckBox chkBox;
		protected System.Web.UI.WebControls.Panel pnlHeader;
		protected System.Web.UI.WebControls.CheckBox chkboxUseAvatar;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstAvatarExp;


		/// <summary>
		/// Set on every request in Page_Load, which runs before the button handlers, so both
		/// handlers can use it.
		/// </summary>
		PelvoRa.Components.BoardClubInfo _blInfo;

		private void Page_Load(object sender, System.EventArgs e)
		{

			int tableId = CommonMethods.RequestInt(Request.Params["TableId"], -1);
			int intClubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);

			
			// Dropping the cached entry first makes the lookup below read the settings from the
			// database and cache them again.
			RemoveObjectCache("BoardClubTableInfo" + tableId);
			_blInfo = (BoardClubInfo)GetObjectFromCache("BoardClubTableInfo" + tableId);
			if(_blInfo == null)
			{
				BoardClubDB dbAdmin = new BoardClubDB();
				_blInfo = dbAdmin.GetBoardInfo(tableId);
				SetObjectToCache("BoardClubTableInfo" + tableId, _blInfo, 30);
			}

			pnlHeader.Style["text-align"] = "center";

			// Display type 0 shows the board subject as bold text, 1 an image and 2 the stored
			// HTML; other values leave the centered header empty.
			switch(_blInfo.BBSDisplayType)
			{
				case 0:
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSSubject));
					pnlHeader.Style["font-size"] = "16px";
					pnlHeader.Style["font-weight"] = "bold";
					break;
				case 1:
					// 이미지
					pnlHeader.Controls.Add(new LiteralControl("<img src='" + _blInfo.BBSImage + "' />"));
					break;
				case 2:  // Html Style일 경우 Html을 그냥 보여줌
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSHtml));
					break;
			}

			if(!IsPostBack)
			{
				ClubInfo clubInfo =  ClubsUtil.GetClubInfo(this, intClubId);
				// Users who fail the authority check get a message and the form is left unfilled.
				if(! ClubsUtil.CheckUserAuthorityForGongJi(this.Page.User.Identity.Name, clubInfo , _blInfo))
				{
					CommonMethods.PrintMsgBack("클럽 관라자만 사용할 수 있습니다.");
					return;
				}

				AvatarDB avatarDb = new AvatarDB();
				SqlDataReader exprResult = avatarDb.GetAvatarExpression();
				rdobtnlstAvatarExp.DataSource = exprResult;
				rdobtnlstAvatarExp.DataTextField = "Description";
				rdobtnlstAvatarExp.DataValueField = "ID";
				rdobtnlstAvatarExp.DataBind();
				exprResult.Close();

				// Reverses the '$'/'^' encoding applied to the "before" parameter by the page that
				// links here.
				ViewState["before"] = CommonMethods.RequestStr(Request.Params["before"], "").Replace("^", "=").Replace("$", "&");
				StateBag sb = ViewState;
				// With page "2", TableId 7 and clubId 3 this gives "page=2&TableId=7&clubId=3",
				// appended to the list link after saving.
				sb["genParam"]
					=
					"page=" +  CommonMethods.RequestStr(Request.Params["page"], "")
							+ "&TableId=" + tableId
							+ "&clubId=" + intClubId
					;
				
			

				int pid = CommonMethods.RequestInt(Request.Params["pid"], 0);
				// Kept in ViewState so MakeDbData still knows which post is being edited on the
				// postback.
				ViewState["pid"] = pid;

				
				PelvoRa.Components.BoardClubDB boardDB = new PelvoRa.Components.BoardClubDB();
				SqlDataReader reader =  boardDB.GetContent(_blInfo.BBSTable, pid);
				// Columns are read by position: 1 subject, 3 content, 6 format, 10 avatar flag, 11
				// avatar expression.
				reader.Read();

				txtContent.Text = reader.GetString(3);
				txtSubject.Text = reader.GetString(1);
				// The stored format byte is used as a list position, so it must fall within the
				// radio list's items.
				rdobtnFormat.SelectedIndex = ((int)reader.GetByte(6));

				// 아바타 관련 속성
				chkboxUseAvatar.Checked = reader.GetBoolean(10);
				rdobtnlstAvatarExp.SelectedIndex = ((int)reader.GetByte(11));
				reader.Close();
				
				// Multipart encoding lets the file inputs reach the server as Request.Files on
				// submit.
				Form.Enctype = "multipart/form-data";
			}
			CommonMethods.SetFocus(txtContent);
		}



		#region 웹 폼 디자이너에서 생성한 코드입니다.
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메소드입니다.
		/// 이 메소드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{   
			this.btnWriteAndList.ServerClick += new System.EventHandler(this.btnWriteAndList_ServerClick);
			this.btnWriteAndBefore.ServerClick += new System.EventHandler(this.btnWriteAndBefore_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void btnWriteAndList_ServerClick(object sender, System.EventArgs e)
		{
			// Page.IsValid reflects the required-field validators, so invalid input saves nothing
			// and the form shows again.
			if(this.Page.IsValid)
			{
				PelvoRa.Components.BoardClubData data = MakeDbData();
				bool bitOption = false;
				bitOption = chkBox.Checked;


				BoardClubDB db = new BoardClubDB();
				// The checkbox value is passed to Modify with the post data and every uploaded
				// file.
				db.Modify(_blInfo.BBSTable, data, Request.Files, bitOption);

				Response.Redirect(GetLink(_blInfo.BBSPageNameList)  +"&" + (string)ViewState["genParam"]);
			}
		}

		private void btnWriteAndBefore_ServerClick(object sender, System.EventArgs e)
		{
			if(this.Page.IsValid)
			{
				PelvoRa.Components.BoardClubData data = MakeDbData();
				bool bitOption = false;
				bitOption = chkBox.Checked;

				BoardClubDB db =new BoardClubDB();
				db.Modify(_blInfo.BBSTable, data, Request.Files, bitOption);

				string before = (string)ViewState["before"];
				// The return URL is used only if it is local; otherwise the board list page is
				// used, as with the other button.
				if(CommonMethods.IsLocalUrl(before))
					Response.Redirect(before);
				else
					Response.Redirect(GetLink(_blInfo.BBSPageNameList)  +"&" + (string)ViewState["genParam"]);
			}
		}

		/// <summary>
		/// Copies the form into a post record, using the pid from ViewState, the selected format
		/// and avatar expression values as bytes, and the client address from REMOTE_ADDR.
		/// </summary>
		private PelvoRa.Components.BoardClubData MakeDbData()
		{
			PelvoRa.Components.BoardClubData data = new PelvoRa.Components.BoardClubData();

			data.PID =  Convert.ToInt32(ViewState["pid"]);
			data.Subject = txtSubject.Text;
			data.Format = (byte)(Convert.ToByte(rdobtnFormat.SelectedItem.Value) );
			data.Content = txtContent.Text;
			data.UserIP = Request.ServerVariables["REMOTE_ADDR"];
			data.UseAvatar = chkboxUseAvatar.Checked;
			data.AvatarExpression = (byte)(Convert.ToByte(rdobtnlstAvatarExp.SelectedItem.Value)) ;

			return data;
		}
	}
}
