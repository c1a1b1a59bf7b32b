using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
namespace PelvoRa.Templates
{
	/// <summary>
	/// GeneralTemplate02에 대한 요약 설명입니다.
	/// </summary>
	public abstract class GeneralTemplate02 : PortalModuleControlEx
	{
		protected System.Web.UI.HtmlControls.HtmlTableCell ContentPane;
		protected System.Web.UI.HtmlControls.HtmlTableCell RightPane;
		protected System.Web.UI.HtmlControls.HtmlTableCell LeftPane;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
				
		}	
		#region Web 양식 디자이너에서 생성한 코드
		
		/// <summary>
		/// Modules must be added in Init, after base.OnInit, so they join view state and postback
		/// handling like declared controls.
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
				// Guests are sent to login with their current address. Members without the page's
				// roles get the denied page. Either redirect ends the request.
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
                    // PaneName has to match a control inside this template. The loop adds modules
                    // to their panes in list order.
                    controlToAdd = CommonMethods.FindControlAll(this, module.PaneName);
					// A CacheTime of 0 means the module is loaded live. Any other value uses the
					// cached wrapper with the same portal id and settings.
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

					// Showing the pane only after it gets a module keeps empty panes as the markup
					// left them.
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
