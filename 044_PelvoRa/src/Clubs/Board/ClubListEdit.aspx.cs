/*
 * Admin page that edits one board's settings. On the first request it loads the BoardClubInfo for
 * TableId into the inputs, keeps the id in ViewState and points the cancel link at the referrer.
 * The update click builds a new info object from the inputs and saves it with UpdateBBSInfo. It
 * then removes the "BoardClubTableInfo"+id cache entry that ClubContent and ClubContentBody read,
 * and redirects to the cancel link's URL.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.Clubs.Board
{
	/// <summary>
	///		ClubListEdit에 대한 요약 설명입니다.
	/// </summary>
	public class ClubListEdit : System.Web.UI.Page
	{
		#region 웹폼 디자이너에 필요한 멤버 변수
		protected System.Web.UI.WebControls.TextBox txtSubject;
		protected System.Web.UI.WebControls.TextBox txtDBTable;
		protected System.Web.UI.WebControls.LinkButton lnkbtnUpdate;
		protected System.Web.UI.WebControls.HyperLink hyplnkCancel;
		protected System.Web.UI.WebControls.TextBox txtImagePath;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstType;
		protected System.Web.UI.WebControls.TextBox txtHtml;
		protected System.Web.UI.WebControls.CheckBoxList chkboxlstRoles;
		protected System.Web.UI.WebControls.TextBox txtListPage;
		protected System.Web.UI.WebControls.TextBox txtContetPage;
		protected System.Web.UI.WebControls.TextBox txtWritePage;
		protected System.Web.UI.WebControls.TextBox txtReplyPage;
		protected System.Web.UI.WebControls.TextBox txtEditPage;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstSubjectDiepMethod;
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
			{
				// Without a referrer the link keeps its markup URL, which is also where the update
				// redirects.
				if (Request.UrlReferrer != null)
					hyplnkCancel.NavigateUrl = Request.UrlReferrer.ToString();

				int moduleId = Convert.ToInt32(Request.Params["moduleId"]);
				// A missing TableId becomes -1.
				int tableId = CommonMethods.RequestInt(Request.Params["TableId"],-1);
				// The update handler reads the id from here, not from the query string.
				ViewState["tableId"] = tableId;
				BoardClubDB bDB = new BoardClubDB();
				BoardClubInfo bInfo = bDB.GetBoardInfo(tableId);
				
				txtDBTable.Text = bInfo.BBSTable;
				txtSubject.Text = bInfo.BBSSubject;
				txtHtml.Text = bInfo.BBSHtml;
				txtImagePath.Text = bInfo.BBSImage;
				// List indices are the stored byte values: display types 0 to 2 match
				// ClubContentBody's header switch, and board type 0 is the mode ClubContent checks
				// with CheckUserAuthorityForGongJi.
				rdobtnlstSubjectDiepMethod.SelectedIndex=bInfo.BBSDisplayType;
				rdobtnlstType.SelectedIndex=bInfo.BBSType;
				txtListPage.Text=bInfo.BBSPageNameList;
				txtContetPage.Text=bInfo.BBSPageNameContent;
				txtWritePage.Text=bInfo.BBSPageNameWrite;
				txtEditPage.Text=bInfo.BBSPageNameEdit;
				txtReplyPage.Text=bInfo.BBSPageNameReply;
			}
		}

		#region 웹폼 디자이너에서 생성한 코드입니다.
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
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
			this.lnkbtnUpdate.Click += new System.EventHandler(this.LinkButton1_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void LinkButton1_Click(object sender, System.EventArgs e)
		{   
			int tableId = Convert.ToInt32(ViewState["tableId"]);
			//수정상황을 Object에 담는다.
			BoardClubInfo bInfo = new BoardClubInfo();
			bInfo.BBSID = tableId;
			bInfo.BBSTable = txtDBTable.Text;
			bInfo.BBSSubject = txtSubject.Text;
			bInfo.BBSHtml = txtHtml.Text;		
			bInfo.BBSImage = txtImagePath.Text;
			// With no item selected, SelectedIndex is -1 and Convert.ToByte throws
			// OverflowException.
			bInfo.BBSDisplayType =Convert.ToByte(rdobtnlstSubjectDiepMethod.SelectedIndex);
			bInfo.BBSType = Convert.ToByte(rdobtnlstType.SelectedIndex);
		
			// Head image name and head CSS class are cleared to empty strings on every save.
			bInfo.BBSImageHeadName="";
			bInfo.BBSCssClassHead="";

			bInfo.BBSPageNameList = txtListPage.Text;
			bInfo.BBSPageNameContent = txtContetPage.Text;
			bInfo.BBSPageNameWrite = txtWritePage.Text;
			bInfo.BBSPageNameEdit = txtEditPage.Text;
			bInfo.BBSPageNameReply = txtReplyPage.Text;
			
			//수정내용을 저장한다.
			BoardClubDB bDB = new BoardClubDB();
			int result = bDB.UpdateBBSInfo(bInfo);
			// Removing the cache entry makes the next board page re-read the saved settings. The
			// browser then goes back to the cancel link's URL.
			CommonMethods.RemoveObjectCache("BoardClubTableInfo" + tableId);

			//리스트로 되돌아간다.
			Response.Redirect(hyplnkCancel.NavigateUrl);
		}
	}
}
