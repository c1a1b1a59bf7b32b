/*
 * Shows a club member's profile. Page_Load reads the member's row for the clubId and userId query
 * values. It then walks the semicolon-separated "subject=column" pairs in the
 * ClubUserOpenInformations app setting and builds one table row per pair. A row gets the member's
 * column value only when its subject appears in the member's own OpenInformations list; otherwise
 * it gets a not-disclosed label. The table is bound to the data list, and the self-introduction is
 * filled in before the reader is closed.
 */
namespace PelvoRa.Clubs {
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Configuration;
	using MyWebLibs.Utilities;
	using PelvoRa.Components;

	public class ClubUserDetail : System.Web.UI.Page {
		protected System.Web.UI.WebControls.DataList datlstUserOpenInfo;
		protected System.Web.UI.WebControls.Label lblName;
		protected System.Web.UI.WebControls.Label lblUserId;
		protected System.Web.UI.WebControls.TextBox txtSelfIntroduction;

		#region 페이지_로드
		private void Page_Load(object sender, System.EventArgs e) {
			DataTable dtMain = new DataTable();
			dtMain.Columns.Add(new DataColumn("infoSubject", typeof(string)));
			dtMain.Columns.Add(new DataColumn("infoContent", typeof(string)));
			DataRow drwNew;

			int clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			string userId = CommonMethods.RequestStr(Request.Params["userId"], "");

			ClubsDB objClub = new ClubsDB();
			SqlDataReader sdrClubUserInfo =
				objClub.GetClubUserInfo(clubId, userId);
			// When no member row matches, the reader is closed and the page renders with its
			// controls left empty.
			if(!sdrClubUserInfo.Read()) {
				sdrClubUserInfo.Close();
				return;
			}

			// 읽어오는 값 씌우기:
			lblName.Text = HttpUtility.HtmlEncode(sdrClubUserInfo["Name"].ToString());
			lblUserId.Text = HttpUtility.HtmlEncode(userId);
			string strUserOpenInformaionKeys = sdrClubUserInfo["OpenInformations"].ToString();
			string strSystemOpenInofrmationKeys =
				ConfigurationSettings.AppSettings["ClubUserOpenInformations"];

			string[] strSystemKeysArray = null;
			string[] strOpenKeysArray = null;
			bool shouldBeShown;
			string[] strPair = null;

			// The setting is split again on every loop check, so "Mail=Email;Birth=Birthday"
			// yields two rows, with subjects Mail and Birth.
			for(int cntIndex=0;
				cntIndex < (strSystemKeysArray = strSystemOpenInofrmationKeys.Split(';')).Length;
				cntIndex++) {

				shouldBeShown = false;
				strPair = strSystemKeysArray[cntIndex].Split('=');
				for(int cntIndex2 = 0;
					cntIndex2 < (strOpenKeysArray = strUserOpenInformaionKeys.Split(';')).Length;
					cntIndex2++) {
					// The match is exact and case-sensitive, and it compares against the subject
					// part of the pair, not the column name.
					if( strOpenKeysArray[cntIndex2] == strPair[0] ) {
						shouldBeShown = true;
					}
				}

				drwNew = dtMain.NewRow();
				drwNew["infoSubject"] = strPair[0];
				if(shouldBeShown) {
					// 생일의 경우 다른 필드와 다른 방식으로 측정:
					if(strPair[1].ToLower() == "birthday") {
						// Only the column name is compared case-insensitively here; the value is
						// formatted as year, month and day with Korean unit suffixes.
						drwNew["infoContent"] = 
							Convert.ToDateTime(sdrClubUserInfo[strPair[1]]).ToString("yyyy년 MM월 dd일");
					} else {
						drwNew["infoContent"] = sdrClubUserInfo[strPair[1]];
					}
				}
				else {
					drwNew["infoContent"] = "공개안함";
				}
				dtMain.Rows.Add(drwNew);
			}

			datlstUserOpenInfo.DataSource = new DataView(dtMain);
			datlstUserOpenInfo.DataBind();
			// 자기소개는 다르게 처리:
			txtSelfIntroduction.Text = sdrClubUserInfo["SelfIntroduction"].ToString();
			// The reader is closed last because the self-introduction is still read from it.
			sdrClubUserInfo.Close();
		}
		#endregion

		#region 웹_폼_디자이너_생성_코드
		protected override void OnInit(EventArgs e) {
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form Designer에 필요합니다.
			//
			InitializeComponent();
			// InitializeComponent runs first so Page_Load is attached before base initialization.
			base.OnInit(e);
		}
		
		/// <summary>
		///		Designer 지원에 필요한 메서드입니다.
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent() {
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
