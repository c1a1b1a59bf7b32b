using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using PelvoRa;
using MyWebLibs.ServerControls;

namespace PelvoRa
{
	/// <summary>
	///		General_Menu에 대한 요약 설명입니다.
	/// </summary>
	public abstract class GeneralMenu : PortalModuleControlEx
	{
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink1;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink2;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink3;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink4;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink5;
		protected System.Web.UI.WebControls.HyperLink hyplnkAdmin;
		protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink6;

		private void Page_Load(object sender, System.EventArgs e)
		{
			this.DataBind();

			// Put user code to initialize the page here
			PortalSettings config = (PortalSettings)System.Web.HttpContext.Current.Items["PortalSettings"];

			// 맨 마지막에 위치한 탭의 권한을 이용하여 관리자 권한을 체크한다.
			TabStripDetails tab = (TabStripDetails)config.DesktopTabs[config.DesktopTabs.Count - 1];
			if( PortalSecurity.IsInRoles(tab.AuthorizedRoles))
			{
				this.hyplnkAdmin.Visible = true;
				hyplnkAdmin.NavigateUrl = GetLink("관리메인");
			}
		}

		/// <summary>
		///		디자이너 지원에 필요한 메서드입니다.
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}

		/// <summary>
		///		디자이너 지원에 필요한 메서드입니다.
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
	}
}
