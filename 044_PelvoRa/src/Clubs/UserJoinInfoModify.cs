using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
using PelvoRa.Components;

// 회원 가입 정보 수정

namespace PelvoRa.Clubs
{
	/// <summary>
	///		userjoininfomodify에 대한 요약 설명입니다.
	/// </summary>
	public class UserJoinInfoModify : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label lblClubSubject;
		protected System.Web.UI.WebControls.Label lblUserName;
		protected System.Web.UI.WebControls.TextBox txtSelfIntroduction;
		protected System.Web.UI.WebControls.Button btnModify;
		protected System.Web.UI.WebControls.CheckBoxList chkboxlstOpenInfo;

		private int _clubId;
		private string _openerUri;

		private void Page_Load(object sender, System.EventArgs e)
		{
			_clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			_openerUri = CommonMethods.RequestStr(Request.Params["openerUri"], "").Replace("^","=").Replace("$","&");
			if (!CommonMethods.IsLocalUrl(_openerUri))
				_openerUri = "";

			// 페이지 로드 시에 다음 코드를 실행하여 페이지를 초기화합니다.
			if (!IsPostBack)
			{
				string loginUserId = this.Page.User.Identity.Name;
				ClubsDB clubsDB = new ClubsDB();

				// 사용자 명
				lblUserName.Text = Request.Cookies["usersInfo"]["Name"].ToString();

				// 클럽 정보 출력
				SqlDataReader reader2 = clubsDB.GetClub(_clubId);

				reader2.Read();
				// 클럽 이름 출력
				lblClubSubject.Text = reader2["Subject"].ToString();

				// 비공개 여부
				ViewState["PublicType"] = (byte)reader2["PublicType"];

				reader2.Close();

				// 사용자 개인 정보 출력
				SqlDataReader reader = clubsDB.GetClubUserInfo(_clubId, loginUserId);

				reader.Read();

				// 이미 선택된 항목 출력할 준비
				string strOpenInfo = reader["OpenInformations"].ToString();

				// 공개 정보 체크 박스 항목 출력
				string[] clubUserOpenInfo = System.Configuration.ConfigurationSettings.AppSettings["ClubUserOpenInformations"].Split(';');
				string[] clubUserSelOpenInfo = strOpenInfo.Split(';');
				foreach (string openInfo in clubUserOpenInfo)
				{
					string[] arOpenInfo = openInfo.Split('=');
					ListItem li = new ListItem(arOpenInfo[0]);
					foreach (string selOpenInfo in clubUserSelOpenInfo)
						if (selOpenInfo == arOpenInfo[0])
							li.Selected = true;
					chkboxlstOpenInfo.Items.Add(li);
				}
				// 자기 소개
				txtSelfIntroduction.Text = reader["SelfIntroduction"].ToString();

				reader.Close();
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
			this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnModify_Click(object sender, System.EventArgs e)
		{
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

			ClubsDB clubsDB = new ClubsDB();

			clubsDB.UpdateMemberInfo(
				_clubId,					// id
				this.Page.User.Identity.Name,	// UserID
				txtSelfIntroduction.Text,		// SelfIntroduction
				strOpenInfo					// OpenInformations
			);
			CommonMethods.PrintMsgAndCloseAndOpenerRedir("수정되었습니다.", _openerUri);
		}
	}
}
