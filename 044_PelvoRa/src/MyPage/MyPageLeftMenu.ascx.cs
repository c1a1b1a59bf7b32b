namespace PelvoRa.MyPage
{
	using System;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using PelvoRa.Components;

	/// <summary>
	///		MyPageLeftMenu에 대한 요약 설명입니다.
	/// </summary>
	public abstract class MyPageLeftMenu : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.HyperLink hyplnkAvatar;
		
		protected System.Web.UI.WebControls.HyperLink hyplnkWriteMail;
		
		protected System.Web.UI.WebControls.HyperLink hyplnkReadMail;
		
		protected System.Web.UI.WebControls.HyperLink hyplnkMessage;
		
		protected System.Web.UI.WebControls.HyperLink hyplnkAvatarManage;
		
		

		private void Page_Load(object sender, System.EventArgs e)
		{
			hyplnkReadMail.NavigateUrl = GetLink("메일읽기");
			hyplnkWriteMail.NavigateUrl = GetLink("메일쓰기");
			hyplnkAvatarManage.NavigateUrl = GetLink("유저아바타설정");
			hyplnkMessage.NavigateUrl = GetLink("사용자메세지관리");
		}

		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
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
