using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
using PelvoRa.Components;

// 동호회 탈퇴
namespace PelvoRa.Clubs
{
	/// <summary>
	///		clubwithdrawalfrom에 대한 요약 설명입니다.
	/// </summary>
	public class WithdrawFormClub : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			int clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			int classId = CommonMethods.RequestInt(Request.Params["classId"], -1);
			int page = CommonMethods.RequestInt(Request.Params["page"], -1);
			string openerUri = CommonMethods.RequestStr(Request.Params["openerUri"], "").Replace("^","=").Replace("$","&");

			ClubsDB clubsDB = new ClubsDB();

			int result = clubsDB.WithdrawalFromClub(clubId, this.Page.User.Identity.Name);
			if (result == 1)
				// 특정창 지정
				if (CommonMethods.IsLocalUrl(openerUri))		
					CommonMethods.PrintMsgRedirectTarget("클럽에서 탈퇴했습니다.", openerUri, "_self");
				else
					CommonMethods.PrintMsgBack("클럽에서 탈퇴했습니다.");
			else if (result == -2)
				CommonMethods.PrintMsgBack("시삽은 탈퇴할 수 없습니다.");
			else
				CommonMethods.PrintMsgBack("클럽에서 탈퇴했습니다..");
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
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
		#endregion
	}
}
