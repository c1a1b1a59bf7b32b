/*
 * Fills a small summary for signed-in visitors: the avatar, an unread mail count and a message
 * count, held in protected strings for the markup. Anonymous visitors see the other placeholder
 * instead.
 */
namespace PelvoRa.Home
{
	using System;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using PelvoRa.Avatar;
	using PelvoRa.Components;

	/// <summary>
	/// UserInfoView에 대한 요약 설명입니다.
	/// </summary>
	public abstract class UserInfoView : PortalModuleControlEx
	{
		protected AvatarPlugIn AvatarPlugIn1;
		
		protected PlaceHolder PlaceHolder1;
		
		protected PlaceHolder PlaceHolder2;

		protected string _recivedNewMailCount="";
		protected string _newMessageCount="";

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(Request.IsAuthenticated)
			{
				string userId = this.Page.User.Identity.Name;
				AvatarPlugIn1.UserID = userId;
				// ViewFrame takes a string, so the boolean is passed as its text form.
				AvatarPlugIn1.ViewFrame = false.ToString();
				AvatarPlugIn1.Position = "";
				AvatarPlugIn1.OnClick = "window.location.href='" + GetLink("유저아바타설정") + "'";
				WebmailDB mail = new WebmailDB();
				// Index 0 is the argument MyPageMain also passes for its received-mail counts; the
				// result is stored as text for binding.
				_recivedNewMailCount = mail.GetUserNetYetReadMailCount(userId,0).ToString();

				MyPageDB myPage = new MyPageDB();
				_newMessageCount = myPage.GetDateContent(userId).ToString();

				PlaceHolder1.Visible = false;
				PlaceHolder2.Visible = true;
			}	
			else
			{
				PlaceHolder1.Visible = true;
				PlaceHolder2.Visible = false;
			}
			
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
