/*
 * Edit form for an existing post. On first load it binds the avatar expression list and stores
 * three values in ViewState: the return URL decoded from "before", the list parameters and the
 * post id. It then fills the fields from the post and calls PrintMsgBack when the viewer fails the
 * edit rule LactureContent uses. Every load adds the board header. Both submit buttons build a
 * BoardLactureData from the form and send it with the uploaded files to Modify; they differ only
 * in where they redirect.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.ServerControls;
using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.NewStudy.Lacture
{
	/// <summary>
	///		LactureEdit에 대한 요약 설명입니다.
	/// </summary>
	public abstract class LactureEdit : PortalModuleControlEx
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

		private void Page_Load(object sender, System.EventArgs e)
		{
			BoardLactureDB dba;
			SqlDataReader dr;
			
			// A missing or non-numeric TableId falls back to -1.
			int tableId = CommonMethods.RequestInt(Request.Params["TableId"],-1);

			_blInfo = (BoardLactureInfo)GetObjectFromCache(
				"BoardLactureTableInfo" + tableId);

			if(_blInfo == null)
			{
				dba = new BoardLactureDB();

				_blInfo = dba.GetBoardInfo(tableId);
				SetObjectToCache(
					"BoardLactureTableInfo" + tableId ,
					_blInfo , 30);
			}

			if(!IsPostBack)  // first loading
			{
				AvatarDB avatarDB = new AvatarDB();
				SqlDataReader avatarReader = avatarDB.GetAvatarExpression();
				// Items show Description and carry ID as their value.
				rdobtnlstAvatarExp.DataSource = avatarReader;
				rdobtnlstAvatarExp.DataTextField = "Description";
				rdobtnlstAvatarExp.DataValueField = "ID";
				rdobtnlstAvatarExp.DataBind();
				avatarReader.Close();

				/// <summary>
				/// ViewState에 돌아갈 페이지의 uri 파라메터 정보를 설정하고
				/// 확인 시에 이파라메터를 토대로 돌아갈 페이지를 정한다.
				/// </summary>
				ViewState["before"]
					= CommonMethods.RequestStr(Request.QueryString["before"],"")
					.Replace("^","=").Replace("$","&");
				
				// For example, page 2 of table 5 gives "page=2&TableId=5", which is appended to
				// the list link after a save.
				ViewState["genParam"] = "page=" + CommonMethods.RequestStr(Request.QueryString["page"],"")
					+ "&TableId=" + tableId;
				
				// Kept in ViewState so the submit handlers write back to the post loaded here,
				// whatever later requests carry.
				int id = CommonMethods.RequestInt(Request.QueryString["id"],0);
				ViewState["id"] = id;

				dba = new BoardLactureDB();
				dr = dba.GetContent(_blInfo.BBSTable, id );

				try
				{
					dr.Read();
					bool isEditable;
					if(PortalSecurity.IsInRoles(_blInfo.BBSRoles))
						isEditable = true;
					else if(_blInfo.BBSType == 0 && dr["UserID"].ToString().Trim() == this.Page.User.Identity.Name)
						isEditable = true;
					else
						isEditable = false;

					if(!isEditable)
						CommonMethods.PrintMsgBack("수정할 수 있는 권한이 없습니다.");

					txtContent.Text			= dr.GetString(3);
					txtSubject.Text			= dr.GetString(1);
					// Selects by position, so format byte 0 picks the first item.
					rdobtnFormat.SelectedIndex	= dr.GetByte(6);
					chkboxUseAvatar.Checked = dr.GetBoolean(10);
					// Also selects by position, so the stored expression byte must equal the
					// item's index in the bound list, not its ID.
					rdobtnlstAvatarExp.SelectedIndex = dr.GetByte(11);
				}
				finally
				{
					// Closes the reader even when a column read throws.
					dr.Close();
				}
				
				/// <remarks>파일을 브라우저로 클라이언트에서 전송하기 위해 필요함</remarks>
				Form.Enctype			= "multipart/form-data";
			}
			
			/// <remarks> 페이지 로딩시 포커스를 잡음</remarks>
			CommonMethods.SetFocus(txtContent);
			pnlHeader.Style["text-align"] = "center";
            // Type 0 shows the subject in bold 16px text, type 1 an image, type 2 the stored HTML
            // as is; any other value adds nothing.
            switch (_blInfo.BBSDisplayType)
            {
                case 0: // display text
                    pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSSubject));
                    pnlHeader.Style["font-size"] = "16px";
                    pnlHeader.Style["font-weight"] = "bold";

                    break;
                case 1: // display image file
                    pnlHeader.Controls.Add(new LiteralControl("<img src='" + _blInfo.BBSImage + "' />"));
                    break;
                case 2: // display html content
                    pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSHtml));
                    break;
            }
		}
		
		#region 웹 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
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
			if(Page.IsValid)
			{
				BoardLactureData bld;
				bld = MakeDbData();

				// Tells Modify whether to delete the post's existing attachments.
				bool deleteOldFile = chkBox.Checked;
				
				BoardLactureDB dba = new BoardLactureDB();
				dba.Modify(_blInfo.BBSTable, bld, Request.Files, deleteOldFile);

				// htmlencode => html페이지로 출력되야 하므로 html 인코딩 필요 없음

				Response.Redirect(
					GetLink(_blInfo.BBSPageNameList) 
					+ "&" + (string)ViewState["genParam"]);
			}
		}

		private void btnWriteAndBefore_ServerClick(object sender, System.EventArgs e)
		{
			if(Page.IsValid)
			{
				BoardLactureData bld;
				bld = MakeDbData();

				bool deleteOldFile = chkBox.Checked;
				
				BoardLactureDB dba = new BoardLactureDB();
				dba.Modify(_blInfo.BBSTable, bld, Request.Files, deleteOldFile);

				// htmlencode => html페이지로 출력되야 하므로 html 인코딩 필요 없음
				string before = (string)ViewState["before"];
				// The decoded return URL is used only when CommonMethods.IsLocalUrl accepts it;
				// otherwise the list page is used.
				if(CommonMethods.IsLocalUrl(before))
					Response.Redirect(before);
				else
					Response.Redirect(
						GetLink(_blInfo.BBSPageNameList) 
						+ "&" + (string)ViewState["genParam"]);
			}
		}

		/// <summary>
		/// Collects the form values; the id comes from ViewState, and the client IP comes from
		/// REMOTE_ADDR.
		/// </summary>
		private BoardLactureData MakeDbData()
		{
			BoardLactureData bld = new BoardLactureData();

			bld.ID			= Convert.ToInt32(ViewState["id"]);
			bld.Subject		= txtSubject.Text;
			bld.Format		= Convert.ToByte(rdobtnFormat.SelectedItem.Value);
			bld.Content		= txtContent.Text;
			bld.UserIP		= Request.ServerVariables["REMOTE_ADDR"];
			bld.UseAvatar	= chkboxUseAvatar.Checked;
			// Uses the selected item's value, which is the ID bound on first load.
			bld.AvatarExpression = Convert.ToByte(rdobtnlstAvatarExp.SelectedItem.Value);

			return bld;
		}

		/// <summary>
		/// Set on every Page_Load, so the click handlers, which run after Load, can rely on it.
		/// </summary>
		private BoardLactureInfo _blInfo;
		
	}
}
