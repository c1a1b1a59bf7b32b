using System;
using System.Security.Principal;
using PelvoRa.Components;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace PelvoRa.WebMail
{
	/// <summary>
	///		WebmailMain에 대한 요약 설명입니다.
	/// </summary>
	public abstract class WebmailMain : PelvoRa.PortalModuleControl
	{
		protected string _userName; 					// 사용자 이름
		protected string _userId;						// 사용자 ID

		protected string _recivedNewMailCount;			// 수신함의 미열람 메일수
		protected string _recivedEntireMailCount;		// 수신함의 전체 메일수
		protected string _sentNewMailCount;				// 발신함의 미열람 메일수
		protected string _sentEntireMailCount;			// 발신함의 전체 메일수
		protected string _wastebasketNewMailCount;		// 휴지통의 미열람 메일수
		protected string _wastebasketEntireMailCount;	// 휴지통의 전체 메일수

		protected int _userEntireSpace;					// 사용자의 전체 메일보관 공간
		protected int _userUsedSpace;					// 사용자가 사용중인 메일보관 공간
		protected int _userFreeSpace;					// 사용자의 비어있는 여유 메일보관 공간
		protected string _spaceGraphHeight;				// 화면에 보여질 그래프 높이

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(Request.IsAuthenticated)
			{
				_userName					= Request.Cookies["usersInfo"]["Name"].ToString();
				_userId						= Context.User.Identity.Name;
				WebmailDB webmailDB				= new WebmailDB();
				_recivedNewMailCount		= webmailDB.GetUserNetYetReadMailCount(_userId,0).ToString();
				_recivedEntireMailCount	= webmailDB.GetUserMailCount(_userId,0).ToString();
				_sentNewMailCount		= webmailDB.GetUserNetYetReadMailCount(_userId,1).ToString();
				_sentEntireMailCount	= webmailDB.GetUserMailCount(_userId,1).ToString();

				_wastebasketNewMailCount	= webmailDB.GetUserNetYetReadMailCount(_userId,2).ToString();
				_wastebasketEntireMailCount	= webmailDB.GetUserMailCount(_userId,2).ToString();


				AdminDB adminDB					= new AdminDB();
				try
				{
					_userEntireSpace			= Convert.ToInt32(adminDB.GetGlobalSetting("MailLimitSize"))*1024;
				}
				catch
				{
					_userEntireSpace			= 20480;
				}
				_userUsedSpace			= webmailDB.GetUserMailTotalSize(_userId)/1024;
				_userFreeSpace			= _userEntireSpace-_userUsedSpace;
				_spaceGraphHeight		= ((((_userUsedSpace*100)/_userEntireSpace)*177)/100).ToString();
				DataBind();
			}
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
