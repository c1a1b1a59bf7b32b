/*
 * Points the webmail side menu's six links at their pages on every request, postbacks included.
 * Four links come straight from `GetLink` page keys. The sent box and wastebasket reuse the
 * read-mail link with `mailboxtype` set to 1 and 2.
 */
using System;
using System.Security.Principal;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;

namespace PelvoRa.WebMail
{
	/// <summary>
	///		WebmailLeftMenu에 대한 요약 설명입니다.
	/// </summary>
	public abstract class WebmailLeftMenu : PelvoRa.PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.HyperLink hyplnkReadMail;
		protected System.Web.UI.WebControls.HyperLink hyplnkDirectory;
		protected System.Web.UI.WebControls.HyperLink hyplnkSentMailBox;
		protected System.Web.UI.WebControls.HyperLink hyplnkReceptionCheck;
		protected System.Web.UI.WebControls.HyperLink hyplnkWastebasketMailBox;
		protected System.Web.UI.WebControls.HyperLink hyplnkWrite;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			hyplnkReadMail.NavigateUrl				= GetLink("메일읽기");
			hyplnkWrite.NavigateUrl					= GetLink("메일쓰기");
			hyplnkReceptionCheck.NavigateUrl		= GetLink("메일수신확인");
			hyplnkDirectory.NavigateUrl				= GetLink("주소록관리");
			// These numbers follow the mailbox numbering that `WebmailMain` passes to its
			// mail-count queries: 0 inbox, 1 sent, 2 wastebasket. The plain read-mail link carries
			// no type at all.
			hyplnkSentMailBox.NavigateUrl			= GetLink("메일읽기")+"&mailboxtype="+1;
			hyplnkWastebasketMailBox.NavigateUrl	= GetLink("메일읽기")+"&mailboxtype="+2;
		}

		#region 웹 폼 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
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
