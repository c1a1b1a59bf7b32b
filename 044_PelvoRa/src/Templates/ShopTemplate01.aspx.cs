using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
namespace PelvoRa.Templates
{
	/// <summary>
	/// ShopTemolate01에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ShopTemolate01 : PortalModuleControlEx
	{
		protected System.Web.UI.HtmlControls.HtmlTableCell ContentPane;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink1;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink2;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink3;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink4;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink5;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink6;
	
		/// <summary>
		/// this.DataBind binds only this control's own tree, not the whole page, and only on the
		/// first request.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// HTML 컨트롤에 데이터를 바인드 합니다.
			if (!IsPostBack)
				this.DataBind();					
		}	
		#region Web 양식 디자이너에서 생성한 코드
		
		/// <summary>
		/// Modules are built in Init so they take part in view state and events.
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
				// A visitor without the page's roles is sent away. A guest goes to login with the
				// '&' in the current URL swapped for '$' so the login link's query stays intact. A
				// member goes to the denied page. The redirect ends the request.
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
                    // ContentPane is the only declared pane here, so PaneName must match it or
                    // another control in the tree.
                    controlToAdd = CommonMethods.FindControlAll(this, module.PaneName);
					// A CacheTime of 0 loads the module control directly. Any other value uses a
					// cached wrapper.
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

					// The target pane is made visible once a module is in it.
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
