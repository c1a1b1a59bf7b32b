/*
 * Sets up the edit link for the enclosing portal module just before rendering. It appends the
 * module id to the URL and shows the link only when the module is editable.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace PelvoRa
{
	/// <summary>
	/// 모듈의 편집 링크. 편집 권한이 있는 사용자에게만 보인다.
	/// 주소에는 모듈 번호(mId)를 붙인다.
	/// </summary>
	public class DesktopModuleTitle : UserControl
	{
		protected System.Web.UI.WebControls.HyperLink hyplnkEdit;

		public string EditUrl
		{
			set{hyplnkEdit.NavigateUrl = value;}
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			Control parent = Parent;
			// Walks up until it reaches a PortalModuleControl ancestor, so this control has to be
			// placed inside one.
			while (!(parent is PortalModuleControl))
				parent = parent.Parent;
			PortalModuleControl module = (PortalModuleControl)parent;
			// The id is appended with "&", so EditUrl needs an existing query string:
			// "Edit.aspx?p=1" becomes "Edit.aspx?p=1&mId=5".
			hyplnkEdit.NavigateUrl += "&mId=" + module.ModuleId;
			hyplnkEdit.Visible = module.IsEditable;
		}

		override protected void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent()
		{
			this.PreRender += new System.EventHandler(this.Page_PreRender);
		}
	}
}
