using System;
using System.Web;
using System.Web.Security;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Xml.Serialization;
using PelvoRa;

namespace PelvoRa.Templates
{
	/// <summary>
	///		Summary description for AdminTemplate01.
	/// </summary>
	public abstract class AdminTemplate01 : PortalModuleControlEx
	{
		protected System.Web.UI.HtmlControls.HtmlTableCell ContentPane;
		protected System.Web.UI.HtmlControls.HtmlTableCell RightPane;
		protected System.Web.UI.HtmlControls.HtmlInputHidden psup;
		protected System.Web.UI.HtmlControls.HtmlTableCell LeftPane;
		protected System.Web.UI.HtmlControls.HtmlTableCell BottomPane;

		#region 웹폼 디자이너에서 생성한 코드
		//웹 폼 디자이너를 지원하는 데 필요합니다.
		//
		// CODEGEN: 이 호출은 웹 폼 디자이너에 의해 필요합니다.
		// 코드 편집기를 사용하여 수정하지마세요.
		//

		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
		}
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
			//
			base.OnInit(e);

			// InitializeComponent runs after base.OnInit here.
			InitializeComponent();

			// 유저정보가 없으면 바로 쫓아냄
			PortalSettings _PortalSettings = (PortalSettings)HttpContext.Current.Items["PortalSettings"];

			// Verify that the current user has access to access this page
			if (PortalSecurity.IsInRoles(_PortalSettings.ActivePage.AuthorizedRoles) == false)
			{
				if ( PortalSecurity.IsInRole("Users") == false )
					Response.Redirect(GetLink("로그인")+"&ReturnUrl="+Request.RawUrl.Replace("&","$"));
				else
					Response.Redirect("~/Admin/AccessDenied.aspx");
			}

			if (_PortalSettings.ActivePage.Modules.Count > 0)
			{
				foreach( ModuleSettings _ModuleSettings in _PortalSettings.ActivePage.Modules)
				{
					// Modules are added during Init so their view state and postback events are
					// restored.
					Control pane = MyWebLibs.Utilities.CommonMethods.FindControlAll(this,_ModuleSettings.PaneName);
					// CacheTime 0 loads the module control directly. Any other value wraps it in
					// CachedPortalModuleControl.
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
					// Panes are made visible only when a module is placed in them.
					pane.Visible = true;
				}
			}
			// The hidden field carries tab id, tab index and page id for client script, in the
			// form "tabid=..:tabndex=..:pageid=..".
			psup.Value = "tabid="+_PortalSettings.ActivePage.TabId+":tabndex="+_PortalSettings.ActivePage.TabIndex+":pageid="+_PortalSettings.ActivePage.PageID;
		}
			
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
	}
}
