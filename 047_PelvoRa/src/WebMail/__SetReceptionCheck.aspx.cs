using System;
using System.Web.UI;
using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.WebMail
{
	public class __SetReceptionCheck : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			int id = CommonMethods.RequestInt(Request.Params["id"],-1);		
			if (id != -1)
			{
				WebmailDB webmailDB = new WebmailDB();			
				webmailDB.SetReception(id);
			}			
			Response.End();
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			// 
			// CODEGEN: ASP.NET 웹 폼 디자이너에 필요한 호출입니다.
			//
			InitializeComponent();
			base.OnInit(e);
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
