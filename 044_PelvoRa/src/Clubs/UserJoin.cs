/*
 * Lets the logged-in user join the club given by clubId. On first load it closes with a message if
 * GetClubUserInfo returns a row, since the user is already a member. Otherwise it shows the user's
 * name from the usersInfo cookie and the club subject. It adds one checkbox per entry of the
 * ClubUserOpenInformations app setting and saves the club's PublicType in ViewState. The join
 * button sends the checked items and that PublicType to JoinClubUser. For PublicType 2 the message
 * says approval is needed; otherwise the cached club object is removed.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
using PelvoRa.Components;

// 동호회 가입

namespace PelvoRa.Clubs
{
	/// <summary>
	///		clubuserjoin에 대한 요약 설명입니다.
	/// </summary>
	public class UserJoin : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox txtSelfIntroduction;
		protected System.Web.UI.WebControls.Label lblClubSubject;
		protected System.Web.UI.WebControls.Label lblUserName;
		protected System.Web.UI.WebControls.Button btnJoin;
		protected System.Web.UI.WebControls.CheckBoxList chkboxlstOpenInfo;

		private int _clubId;

		private void Page_Load(object sender, System.EventArgs e)
		{
			_clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);

			// 페이지 로드 시에 다음 코드를 실행하여 페이지를 초기화합니다.
			if (!IsPostBack)
			{
				string loginUserId = this.Page.User.Identity.Name;
				ClubsDB clubsDB = new ClubsDB();

				// 가입된 사용자인지 체크
				SqlDataReader reader = clubsDB.GetClubUserInfo(_clubId, loginUserId);

				if (reader.Read())
				{
					reader.Close();
					// Both branches close the reader before going on, so it is never left open.
					CommonMethods.PrintMsgAndClose("이미 가입하셨습니다.");
				}
				else
				{
					reader.Close();
					lblUserName.Text = Request.Cookies["usersInfo"]["Name"].ToString();

					// 클럽 정보 출력
					SqlDataReader reader2 = clubsDB.GetClub(_clubId);

					reader2.Read();
					lblClubSubject.Text = reader2["Subject"].ToString();

					// The value is kept in ViewState because btnJoin_Click runs on a postback,
					// where this first-load branch is skipped.
					ViewState["PublicType"] = (byte)reader2["PublicType"];

					reader2.Close();

					// 공개 정보 체크 박스 항목 출력
					string[] clubUserOpenInfo = System.Configuration.ConfigurationSettings.AppSettings["ClubUserOpenInformations"].Split(';');

					foreach (string openInfo in clubUserOpenInfo)
					{
						// Only the text before '=' becomes the checkbox label. For example, the
						// setting "A=x;B=y" gives checkboxes A and B.
						string[] arOpenInfo = openInfo.Split('=');
						ListItem li = new ListItem(arOpenInfo[0]);
						chkboxlstOpenInfo.Items.Add(li);
					}
				}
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
			this.btnJoin.Click += new System.EventHandler(this.btnJoin_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
		private void btnJoin_Click(object sender, System.EventArgs e)
		{
			// The checked labels are joined with ';' and no trailing separator. Checking A and B
			// gives "A;B", and checking none gives an empty string.
			string strOpenInfo = string.Empty;		// 공개정보

			foreach (ListItem li in chkboxlstOpenInfo.Items)
			{
				if (li.Selected)
				{
					if (strOpenInfo == string.Empty)
						strOpenInfo += li.Text;
					else
						strOpenInfo += ";" + li.Text;
				}
			}

			byte publicType = (byte)ViewState["PublicType"];
			ClubsDB clubsDB = new ClubsDB();
			int result = clubsDB.JoinClubUser(_clubId, this.Page.User.Identity.Name, txtSelfIntroduction.Text, strOpenInfo, publicType);
			// JoinClubUser returning -1 is treated as a server-side failure; any other value
			// counts as a successful join.
			if (result != -1)
			{
				if (publicType == 2)		// 비공개 동호회인 경우 승인 필요
					CommonMethods.PrintMsgAndCloseAndOpenerReload("비공개 동호회이므로 승인후 이용이 가능합니다.\\n5일안에 시삽의 승인이 없으면 자동 삭제됩니다.");
				else
				{
					// 공개 동호회는 바로 가입
					string clubObjKey = "objClub_" + _clubId;
					// The cache key is "objClub_" plus the club id; clubId 7 gives "objClub_7".
					CommonMethods.RemoveObjectCache(clubObjKey);
					CommonMethods.PrintMsgAndCloseAndOpenerReload("가입되었습니다.");
				}
			}
			else
				CommonMethods.PrintMsgAndClose("서버측 오류로 가입이 실패했습니다..");
		}
	}
}
