/*
 * Lists the six most recent club announcements. It builds _frontUri, the link prefix to the
 * announcement board that is found by its subject, and stores the current raw URL in the session.
 */
namespace PelvoRa.Clubs
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using PelvoRa;
	using PelvoRa.Components;

	public abstract class FragAnnouncements : PortalModuleControlEx
    {
        #region 변수
        //강좌게시판 목록
		protected System.Web.UI.WebControls.DataList datlstAnnouncment ;
		protected string _frontUri;
		#endregion
		
		#region 페이지_로드
		private void Page_Load(object sender, System.EventArgs e)
		{
			BoardLactureDB bLDB = new BoardLactureDB();
			int tblId = bLDB.GetBoardIdBySubject("클럽 공지사항");
			// The prefix ends in "group0=" so that a value can be appended to it.
			_frontUri = GetLink("클럽일반보드_내용") + "&TableId=" + tblId + "&page=0&group0=";

			ClubsDB cDB = new ClubsDB();
			datlstAnnouncment.DataSource = cDB.GetClubAnnouncementRecent(6);
			datlstAnnouncment.DataBind();

			// The current request's raw URL is stored under this session key.
			Session["LactureForVistedIncrease"] = Request.RawUrl;
		}
		
		#region 이벤트 핸들러
		#endregion
		
		#region 페이지_디자이너에서생성한코드
		protected override void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}
		
		private void InitializeComponent()
		{
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
		#endregion
	}
}
