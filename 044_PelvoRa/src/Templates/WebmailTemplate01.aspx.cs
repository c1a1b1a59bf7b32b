using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
namespace PelvoRa.Templates
{
	/// <summary>
	/// WebmailTemplate01에 대한 요약 설명입니다.
	/// </summary>
	public abstract class WebmailTemplate01 : PortalModuleControlEx
	{		
		protected System.Web.UI.HtmlControls.HtmlTableCell ContentPane;
		protected System.Web.UI.HtmlControls.HtmlTableCell LeftPane;
	
		/// <summary>
		/// The page is bound only on the first load. Postbacks keep the values held in view state.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// HTML 컨트롤에 데이터를 바인드 합니다.
			if (!IsPostBack)
				this.Page.DataBind();				
		}	
		#region Web 양식 디자이너에서 생성한 코드
		
		/// <summary>
		/// Modules are added during Init so they exist before view state and postback events.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			base.OnInit(e);
			InitializeComponent();

			// 현재 포탈 설정을 얻습니다.
			PortalSettings settings = (PortalSettings) HttpContext.Current.Items["PortalSettings"];

			// 보는 사람과 관련된 패널 조각만 보여줍니다.
			if (!PortalSecurity.IsInRoles(settings.ActivePage.AuthorizedRoles))
			{				
				// The viewer does not hold the page's roles. A guest is redirected to login with a
				// return address, and a member goes to the denied page. The redirect ends
				// processing.
				if (!PortalSecurity.IsInRole("Users"))
					Response.Redirect(GetLink("로그인") + "&ReturnUrl=" + Request.RawUrl.Replace("&","$"));
				else
					Response.Redirect("~/Admin/AccessDenied.aspx");
			}

			if (settings.ActivePage.Modules.Count > 0) 
			{
				// 몇몇의 모듈 설정이 항목을 검사합니다.
				// 만약에 페이지에 모듈들이 나와 있지 않은 상태라면 이 과정을 
				// 완전히 건너 뜁니다.
				Control controlToAdd;
				PortalModuleControl portalModule;
				CachedPortalModuleControl cachedModule;
				
				foreach (ModuleSettings module in settings.ActivePage.Modules) 
				{ 
                    // This layout declares only ContentPane and LeftPane. A module's PaneName must
                    // name a control found in this template.
                    controlToAdd = CommonMethods.FindControlAll(this, module.PaneName);
					// Zero cache time loads the module live each request. Otherwise the cached
					// wrapper carries the same settings.
					if (module.CacheTime == 0) 
					{
						portalModule = (PortalModuleControl)Page.LoadControl(module.DesktopSrc);
						portalModule.PortalId = settings.PortalId;
						portalModule.ModuleConfiguration = module;
						controlToAdd.Controls.Add(portalModule);
					} 
					else  
					{
						cachedModule = new CachedPortalModuleControl();
						cachedModule.PortalId = settings.PortalId;
						cachedModule.ModuleConfiguration = module;
						controlToAdd.Controls.Add(cachedModule);
					}

					// A pane is shown only once a module has been placed in it.
					controlToAdd.Visible = true;
				}
			}
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
