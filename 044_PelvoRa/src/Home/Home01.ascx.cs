/*
 * Home page module control. It registers page scripts and shows the hot news HTML stored in the
 * global setting "hotNewsContent", which EditHotNews edits. In PreRender it shows the admin and
 * edit links when the current user is in the roles authorized for the last desktop tab.
 */
namespace PelvoRa.Home
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		Home01에 대한 요약 설명입니다.
	/// </summary>
	public abstract class Home01 : PortalModuleControlEx
	{
			protected System.Web.UI.WebControls.HyperLink hyplnkAdmin;
			protected MyWebLibs.ServerControls.RollOverHyperLink RollOverHyperLink1;
			protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink2;
			protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink3;
			protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink4;
			protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink5;
			protected MyWebLibs.ServerControls.RollOverHyperLink Rolloverhyperlink6;
			protected System.Web.UI.WebControls.HyperLink hyplnkEdit;
			protected System.Web.UI.HtmlControls.HtmlGenericControl HotNewsContent;
			protected System.Web.UI.WebControls.PlaceHolder LoginHolder;

		private void Page_Load(object sender, System.EventArgs e)
		{
			//Default Page Scripts
			string scripts = @"
<script language=""javascript"">
<!--
	MM_preloadImages('NewStudy/images/login_bt01_b.gif','NewStudy/images/login_bt02_b.gif','NewStudy/images/head_bt01_b.gif','NewStudy/images/head_bt02_b.gif','NewStudy/images/head_bt03_b.gif','NewStudy/images/head_bt04_b.gif','NewStudy/images/head_bt05_b.gif','NewStudy/images/head_bt06_b.gif');
-->
</script>";
			// Registered as a startup script, so it is emitted toward the end of the form, after
			// the client script block registered below.
			Page.RegisterStartupScript("Home01_ascx_StartupScript", scripts);

			// Put user code to initialize the page here
			string dreamWeaverScript = @"
<script language=""JavaScript"" src=""{0}/Include/DreamweaverScript.js"">
</script>
		";
			// ApplicationPath is "/" at the site root or a path like "/app" otherwise; trimming a
			// trailing slash makes the format give "/Include/..." rather than "//Include/..." at
			// the root.
			string appName = System.Web.HttpContext.Current.Request.ApplicationPath;
			if (appName[appName.Length-1] == '/')
				appName = appName.Substring(0, appName.Length-1);
			dreamWeaverScript = string.Format(dreamWeaverScript, appName);
			Page.RegisterClientScriptBlock("dreamWeaverScript", dreamWeaverScript);

			// News Content
			AdminDB adminDB = new AdminDB();
			// The setting is inserted as raw HTML on every request, including postbacks.
			string newsContent = adminDB.GetGlobalSetting("hotNewsContent");
			((HtmlContainerControl)HotNewsContent).InnerHtml = newsContent;

			if (!IsPostBack)
			{
				// Binding runs only on the first load.
				DataBind();
			}
		}

		private void Page_PreRender(object sender, EventArgs e)
		{
			PortalSettings pSettings = (PortalSettings)HttpContext.Current.Items["PortalSettings"];
			// Only the last entry of DesktopTabs is checked, and its AuthorizedRoles decide
			// whether the links appear.
			TabStripDetails tsd = (TabStripDetails)pSettings.DesktopTabs[ pSettings.DesktopTabs.Count - 1 ];

			if (PortalSecurity.IsInRoles( tsd.AuthorizedRoles ))
			{
				// The links are made visible only on a role match; otherwise they keep their
				// declared visibility.
				hyplnkAdmin.Visible = true;
				hyplnkAdmin.NavigateUrl = GetLink("관리메인");

				hyplnkEdit.Visible = true;
			}
		}

		#region Web Form 디자이너에서 생성한 코드

		//CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
		//다음 메서드를 수정하려면 코드 편집기를 사용하여 수정하십시오.
		override protected void OnInit(EventArgs e)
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
			this.PreRender += new System.EventHandler(this.Page_PreRender);
		}
		#endregion

	}
}
