using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace PelvoRa
{
	/// <summary>
	///		CDefault의 요약 설명입니다.
	/// </summary>
	public class CDefault : System.Web.UI.Page
	{
		public CDefault()
		{
			Page.Init += new System.EventHandler(Page_Init);
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			if( Request.Browser["IsMobileDevice"] == "true")
				Response.Redirect("MobileDefault.aspx");
			else
				Response.Redirect("DesktopDefault.aspx");
		}

		private void Page_Init(object sender, System.EventArgs e)
		{
			InitializeComponent();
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
