/*
 * Builds the desktop page by loading the user control named by the active page's template in the
 * per-request PortalSettings, and adding it to PagePlaceHolder before base initialization runs.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using PelvoRa;

namespace PelvoRa
{
	/// <summary>
	///		DesktopDefault에 대한 요약 설명입니다.
	/// </summary>
	public class DesktopDefault : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.PlaceHolder PagePlaceHolder;

		protected override void OnInit(EventArgs e)
		{
			
			PortalSettings config = (PortalSettings) Context.Items["PortalSettings"];

			System.Web.UI.Control ctl = LoadControl(config.ActivePage.PageTemplateName);

			PagePlaceHolder.Controls.Add(ctl);

			// 부모 클래스의 OnInit 메서드를 호출한다.
			base.OnInit(e);
		}
	}
}
