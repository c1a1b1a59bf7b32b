/*
 * Renders the sub menu for one club, chosen by the clubId request parameter. On first load it
 * shows the club name, class label and icon from ClubsUtil.GetClubInfo, and reveals the management
 * link only when the logged-in user equals the club's sysop id. It also fills a drop-down with the
 * club's boards and builds the navigation and script links. Picking a board posts back, and the
 * change handler redirects to that board's list, passing the chosen index as dlIdx2 so the next
 * first load restores the selection.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
using PelvoRa.Components;


namespace PelvoRa.Clubs
{
	/// <summary>
	///		동호회 서브 메뉴 컨트롤입니다.
	/// </summary>
	public abstract class SubClubMenu : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Image imgClass;
		protected System.Web.UI.WebControls.Label lblClass;
		protected System.Web.UI.WebControls.Label lblClubName;

		//URL Link 들
		protected System.Web.UI.WebControls.HyperLink hyplnkSubClubHome;
		protected System.Web.UI.WebControls.HyperLink hyplnkJoinInfoModify;
		protected System.Web.UI.WebControls.HyperLink hyplnkClubWithdrawal;
		protected System.Web.UI.WebControls.DropDownList drpdnlstMenuList;
		protected System.Web.UI.WebControls.HyperLink hyplnkClubManagement;
		protected System.Web.UI.WebControls.HyperLink hyplnkMemberList;

		private int _clubId;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// This runs on every request, postbacks included. The drop-down handler runs after
			// Load and needs _clubId to build its redirect URLs.
			_clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
		// 페이지 로드 시에 다음 코드를 실행하여 페이지를 초기화합니다.
			if (!IsPostBack)
			{
				ClubInfo clubInfo = ClubsUtil.GetClubInfo(this, _clubId);

				string subject, sysopId, sysopName;
				int classId;

				subject   = clubInfo.subject;
				sysopId   = clubInfo.sysopId;
				sysopName = clubInfo.sysopName;
				classId   = clubInfo.classId;

				lblClubName.Text = subject;

				string userId = this.Page.User.Identity.Name;

				// Only the sysop gets the management link made visible and given a URL.
				if (userId == sysopId)
				{
					hyplnkClubManagement.Visible = true;
					hyplnkClubManagement.NavigateUrl = GetLink("클럽관리") + "&clubId=" + _clubId;
				}

				// 클럽 분류 아이콘, 이름 표시
				lblClass.Text = clubInfo.className;
				imgClass.ImageUrl = clubInfo.classImagePath;

				ClubsDB clubsDB = new ClubsDB();

				SqlDataReader reader = clubsDB.GetBoardList(_clubId);

				drpdnlstMenuList.DataSource = reader;
				drpdnlstMenuList.DataTextField = "Subject";
				drpdnlstMenuList.DataValueField = "ID";
				drpdnlstMenuList.DataBind();

				// The reader is closed only after DataBind has read all its rows into the list
				// items.
				reader.Close();

				// The placeholder is inserted after binding, so it sits at index 0 and the boards
				// start at 1. The change handler treats index 0 as a return to the club home.
				// dlIdx2 stores the index with the placeholder counted, so the second bound board
				// is 2.
				drpdnlstMenuList.Items.Insert(0, new ListItem("-- 게시판 선택 --", "0"));
				drpdnlstMenuList.SelectedIndex = CommonMethods.RequestInt(Request.Params["dlIdx2"], 0);

				hyplnkSubClubHome.NavigateUrl = GetLink("클럽서브메인") + "&clubId=" + _clubId;
				hyplnkMemberList.NavigateUrl = GetLink("클럽회원보기") + "&clubId=" + _clubId;
				
				// The link's '=' and '&' become '^' and '$' so the URL can travel as one value.
				// For example, "a=1&b=2" becomes "a^1$b^2". The join-info and withdrawal pages
				// reverse this on their openerUri parameter.
				hyplnkJoinInfoModify.NavigateUrl = "javascript:OpenJoinInfoModifyWin(" + _clubId
					+ ",'" + GetLink("클럽메인").Replace("=","^").Replace("&","$")
					+ "')";

				hyplnkClubWithdrawal.NavigateUrl = "javascript:WithdrawalFromClub(" + _clubId
					+ ",'" + GetLink("클럽메인").Replace("=","^").Replace("&","$")
					+ "')";
			}
		}
		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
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
			this.drpdnlstMenuList.SelectedIndexChanged += new System.EventHandler(this.drpdnlstMenuList_SelectedIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void drpdnlstMenuList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(((DropDownList)sender).SelectedIndex == 0)
				Response.Redirect(GetLink("클럽서브메인") + "&clubId=" + _clubId);
			else
			{
				// Items other than the placeholder take their Value from the board row's ID
				// column, so this is the board id.
				int tableId = Convert.ToInt32(((DropDownList)sender).SelectedItem.Value);
				Response.Redirect(GetLink("클럽보드_목록")
					+ "&TableId=" + tableId + "&clubId=" + _clubId + "&dlIdx2=" + ((DropDownList)sender).SelectedIndex
					);
			}
		}
	}
}
