/*
 * Club page template. OnInit checks the page's roles: users outside them go to the login link, or
 * to the access-denied page if they are already in "Users". It then loads each configured module
 * into its pane. When a clubId parameter is present, it checks membership for non-open clubs and
 * counts one visit per club per session. On first load, Page_Load fills the "my clubs" list for
 * signed-in users. Picking a club redirects with clubId and dlIdx1, so the reloaded page selects
 * the same entry again.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml.Serialization;
using MyWebLibs.Utilities;
using PelvoRa.Components;
using PelvoRa.Clubs;

namespace PelvoRa.Templates
{
	/// <summary>
	///		Summary description for ClubsTemplate01.
	/// </summary>
	public abstract class ClubsTemplate01 : PortalModuleControlEx
	{
		protected System.Web.UI.HtmlControls.HtmlTableCell ContentPane;
		protected System.Web.UI.WebControls.DropDownList drpdnlstMyClubs;

		#region 웹폼 디자이너에서 생성한 코드
		//웹 폼 디자이너를 지원하는 데 필요합니다.
		//
		// CODEGEN: 이 호출은 웹 폼 디자이너에 의해 필요합니다.
		// 코드 편집기를 사용하여 수정하지마세요.
		//

		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
			if ( !IsPostBack) 
			{
				DataBind();
				if ( Request.IsAuthenticated )
				{
					ClubsDB db = new ClubsDB();
					SqlDataReader r = db.GetUserClubs(Page.User.Identity.Name);
					drpdnlstMyClubs.DataSource=r;
					drpdnlstMyClubs.DataValueField="ClubID";
					drpdnlstMyClubs.DataTextField="Subject";
					drpdnlstMyClubs.DataBind();
					r.Close();
					drpdnlstMyClubs.Items.Insert(0,new ListItem("---- 내가 가입한 클럽 ----",""));
					// dlIdx1 is the index set by the redirect in
					// drpdnlstMyClubs_SelectedIndexChanged. It counts the placeholder at index 0,
					// so its default of 0 selects the placeholder.
					drpdnlstMyClubs.SelectedIndex = CommonMethods.RequestInt(Request.Params["dlIdx1"],0);
				}
				else
				{
					drpdnlstMyClubs.Items.Add(new ListItem("---- 로그인 후 사용가능 ----",""));
					drpdnlstMyClubs.Enabled=false;
				}
			}
		}

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
			//
			base.OnInit(e);
			InitializeComponent();

			// 유저정보가 없으면 바로 쫓아냄
			PortalSettings _PortalSettings = (PortalSettings)HttpContext.Current.Items["PortalSettings"];

			// Verify that the current user has access to access this page
			if (PortalSecurity.IsInRoles(_PortalSettings.ActivePage.AuthorizedRoles) == false)
			{
				// In the return URL, & is replaced by $ so that it does not split the login link's
				// own query string.
				if ( PortalSecurity.IsInRole("Users") == false )
					Response.Redirect(GetLink("로그인")+"&ReturnUrl="+Request.RawUrl.Replace("&","$"));
				else
					Response.Redirect("~/Admin/AccessDenied.aspx");
			}

			if (_PortalSettings.ActivePage.Modules.Count > 0)
			{
				foreach( ModuleSettings _ModuleSettings in _PortalSettings.ActivePage.Modules)
				{
					Control pane = MyWebLibs.Utilities.CommonMethods.FindControlAll(this,_ModuleSettings.PaneName);
					// A CacheTime of 0 loads the module's control directly; any other value wraps
					// the settings in a CachedPortalModuleControl.
					if (_ModuleSettings.CacheTime==0) 
					{
						Control ctrlModule = Page.LoadControl(_ModuleSettings.DesktopSrc);
						PortalModuleControl objPortalModule = (PortalModuleControl)ctrlModule;
						objPortalModule.PortalId = _PortalSettings.PortalId;

						objPortalModule.ModuleConfiguration = _ModuleSettings; 
						pane.Controls.Add (objPortalModule);
					} 
					else 
					{
						PortalModuleControl objPortalModule = new CachedPortalModuleControl();
						objPortalModule.PortalId = _PortalSettings.PortalId;
						objPortalModule.ModuleConfiguration = _ModuleSettings;
						pane.Controls.Add (objPortalModule);
					}
					pane.Visible = true;
				}
			}

			// 일반 사용자만 히트수를 올린다.
			int clubId						= CommonMethods.RequestInt(Request.Params["clubId"], -1);
			// A missing or invalid clubId gives -1, which skips the membership check and the visit
			// count.
			if ( clubId != -1 )
			{
				// 시삽여부를 구한뒤
				string userName				= Page.User.Identity.Name;
				bool isSisap = ClubsUtil.CheckUserIsAdmin(userName);
				ClubInfo clubInfo			= ClubsUtil.GetClubInfo(this,clubId);
				// 혹시 오픈형이 아닐경우 회원인지 체크
				if ( clubInfo.publicType > 0 && !isSisap )
				{
					ClubsDB clubsDB = new ClubsDB();
					// An rc of -1, or an rc of 0 when publicType is 2, triggers PrintMsgBack;
					// admins skip this check entirely.
					int rc = clubsDB.CheckClubUser(clubId,userName);
					if ( rc == -1 )
						CommonMethods.PrintMsgBack("회원만 사용할 수 있는 클럽입니다.");
					if ( clubInfo.publicType == 2 && rc==0)
						CommonMethods.PrintMsgBack("아직 시삽의 승인이 나지 안았습니다.");
				}
				// 방문횟수를 업데이트 
				if ( Page.Session["ClubVisited"+clubId]==null && !isSisap )
				{
					// The session key includes the club id, so each club's count rises at most
					// once per session; admins are never counted.
					ClubsDB clubsDB = new ClubsDB();
					clubsDB.UserVisitedCountIncrease(clubId, userName);
					Page.Session["ClubVisited"+clubId]="visited";
				}
			}
		}
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.drpdnlstMyClubs.SelectedIndexChanged += new System.EventHandler(this.drpdnlstMyClubs_SelectedIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void drpdnlstMyClubs_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Index 0 is the inserted placeholder, which leads back to the club main page instead
			// of to a club.
			if ( ((DropDownList)sender).SelectedIndex==0)
				Response.Redirect(GetLink("클럽메인"));
			else
			{
				int tempClubId	= Convert.ToInt32(((DropDownList)sender).SelectedItem.Value);
				Response.Redirect(GetLink("클럽서브메인")+"&clubId="+tempClubId+"&dlIdx1="+((DropDownList)sender).SelectedIndex);
			}
		}
	}
}
