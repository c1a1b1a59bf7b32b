/*
 * Builds the My Page dashboard: the avatar, today's plan, unread and total mail counts per
 * mailbox, mail space usage with a bar height, a message count and the user's club list. The
 * avatar, today's plan and the club link base are set on every load. The cookie name, counts,
 * space figures and club binding are set only on the first load, ending with DataBind so the
 * protected fields reach the markup. Each bound club item then gets a link built from the club
 * sub-main link plus its ClubID.
 */
namespace PelvoRa.MyPage
{
	using System;
	using System.Data.Common;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using PelvoRa.Avatar;
	using PelvoRa.Components;

	/// <summary>
	///		MyPageMain에 대한 요약 설명입니다.
	/// </summary>
	public abstract class MyPageMain : PortalModuleControlEx
	{
		protected AvatarPlugIn AvatarPlugIn1;
		
		protected System.Web.UI.WebControls.Label lblTodayPlan;

		protected string _userName;
		
		protected string _userId;

		protected string _recivedNewMailCount;
		protected string _recivedEntireMailCount;

		protected string _sentNewMailCount;
		protected string _sentEntireMailCount;

		protected string _wastebasketNewMailCount;
		protected string _wastebasketEntireMailCount;

		protected int _userEntireSpace;
		protected int _userUsedSpace;
		protected int _userFreeSpace;

		protected string _spaceGraphHeight;
		protected DataList datlstMyClubs;

		protected string _newMessageCount;
		
		protected string _clubSubMainLink;

		private void Page_Load(object sender, System.EventArgs e)
		{
			//================================================[User 리본아바타 표시]
			_userId = this.Page.User.Identity.Name;
			AvatarPlugIn1.UserID = _userId;
			AvatarPlugIn1.ViewFrame = false.ToString();
			AvatarPlugIn1.Position = "";
			AvatarPlugIn1.OnClick = "window.location.href='" + GetLink("유저아바타설정") + "'";

			
			//================================================[My Page Main]
			
			//	Today's plan 정보
			MyPageDB myPageDb = new MyPageDB();
			// This overload takes a date and returns a reader over that day's row; the
			// single-argument overload further down returns the value used as the message count.
			SqlDataReader reader = myPageDb.GetDateContent(_userId,DateTime.Today);
			if(reader.Read())
				lblTodayPlan.Text = Server.HtmlEncode(reader["rtNote"].ToString()).Replace("\n","<br>");

			reader.Close();

			_clubSubMainLink = GetLink("클럽서브메인");

			if(!IsPostBack)
			{
				// Requires a usersInfo cookie with a Name key.
				_userName = Request.Cookies["usersInfo"]["Name"].ToString();

				//	Webmail 읽지 않은 메일 갯수
				WebmailDB webmailDb = new WebmailDB();
				// Arguments 0, 1 and 2 select the mailboxes whose unread and total counts fill the
				// received, sent and wastebasket fields.
				_recivedNewMailCount = webmailDb.GetUserNetYetReadMailCount(_userId,0).ToString();
				_recivedEntireMailCount = webmailDb.GetUserMailCount(_userId,0).ToString();

				_sentNewMailCount = webmailDb.GetUserNetYetReadMailCount(_userId,1).ToString();
				_sentEntireMailCount = webmailDb.GetUserMailCount(_userId,1).ToString();

				_wastebasketNewMailCount = webmailDb.GetUserNetYetReadMailCount(_userId,2).ToString();
				_wastebasketEntireMailCount = webmailDb.GetUserMailCount(_userId,2).ToString();

				AdminDB adminDB = new AdminDB();

				try {
					// The setting is multiplied by 1024. If the setting is missing or not numeric,
					// any exception falls back to 20480.
					_userEntireSpace = Convert.ToInt32(adminDB.GetGlobalSetting("MailLimitSize")) * 1024;
				}
				catch {
					_userEntireSpace =20480;
				}
				// The total size is divided by 1024 using integer division.
				_userUsedSpace = webmailDb.GetUserMailTotalSize(_userId) / 1024;
				_userFreeSpace = _userEntireSpace - _userUsedSpace;

				// The used percentage is scaled to 177 with integer arithmetic. For example, 5120
				// of 20480 gives 25, then 25*177/100 = 44.
				_spaceGraphHeight = (_userUsedSpace*100/_userEntireSpace *177/100 ).ToString();

				MyPageDB myPage = new MyPageDB();
				_newMessageCount = myPage.GetDateContent(_userId).ToString();

				ClubsDB clubsDB = new ClubsDB();
				SqlDataReader clubsReader = clubsDB.GetUserClubs(Page.User.Identity.Name);
				datlstMyClubs.DataSource = clubsReader;
				
				DataBind();

				// The reader is closed only after DataBind has read its rows.
				clubsReader.Close();

			}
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
			this.datlstMyClubs.ItemDataBound += new DataListItemEventHandler(datlstMyClubs_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void datlstMyClubs_ItemDataBound(object sender, DataListItemEventArgs e)
		{

			// Header, footer and separator items carry no data row, so only item and alternating
			// item rows receive a link.
			if((e.Item.ItemType == ListItemType.Item)||(e.Item.ItemType == ListItemType.AlternatingItem))
			{
				
				// Binding to a SqlDataReader makes each DataItem a DbDataRecord.
				int clubId = (int)((DbDataRecord)e.Item.DataItem)["ClubID"];
					
				// ClubID 12 appends &clubId=12, so the base link is expected to already contain a
				// query string.
				string link = _clubSubMainLink + "&clubId=" + clubId;

				HtmlAnchor objHyperLink = (HtmlAnchor)e.Item.FindControl("aClub");
				objHyperLink.Attributes["href"] = link;
				
			}
		}




	}
}
