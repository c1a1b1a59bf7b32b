/*
 * Shows one club member's profile. The club and user ids come from the query, and a single reader
 * supplies the name, the open-information list and the self-introduction. Each "label=column"
 * entry of ClubUserOpenInformations becomes a row in the DataTable. A row shows the column's value
 * only when the member's ';'-separated OpenInformations list contains that label.
 */
namespace PelvoRa.Clubs
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Configuration;

	using System.Data.SqlClient;

	using PelvoRa;
	using PelvoRa.Components;
	using Mywl = MyWebLibs.Utilities.CommonMethods;

	public class ClubUserDetail : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataList datlstUserOpenInfo;
		protected System.Web.UI.WebControls.Label lblName;
		protected System.Web.UI.WebControls.Label lblUserId;
		protected System.Web.UI.WebControls.TextBox txtSelfIntroduction;

		private void Page_Load(object sender, System.EventArgs e)
		{
            DataTable dt = new DataTable();
			dt.Columns.Add(new DataColumn("infoSubject", typeof(string)));
			dt.Columns.Add(new DataColumn("infoContent", typeof(string)));
			DataRow dr;
			
			int clubId = Mywl.RequestInt(Request.Params["clubId"], -1);
			string userId = Mywl.RequestStr(Request.Params["userId"], "");

            ClubsDB cDB = new ClubsDB();
			SqlDataReader drUserInfo = cDB.GetClubUserInfo(clubId, userId);
			drUserInfo.Read();

			lblName.Text	= Server.HtmlEncode(drUserInfo["Name"].ToString());
			lblUserId.Text	= Server.HtmlEncode(userId);

			string openInfo = drUserInfo["OpenInformations"].ToString();
			// Entries have the form "label=column". The label is compared with the member's list,
			// and the column names the reader field to show.
			string[] userInformations = ConfigurationSettings.AppSettings["ClubUserOpenInformations"].Split(';');
			string[] openInformations = openInfo.Split(';');

			foreach(string temp in userInformations)
			{
                string[] keyname = temp.Split('=');
				bool opened = false;

				foreach(string oInfo in openInformations)
					if(oInfo == keyname[0])
						opened = true;

                dr = dt.NewRow();
				dr["infoSubject"] = keyname[0];

				if(opened)
					if(keyname[1].ToLower() == "birthday")
						dr["infoContent"] = Convert.ToDateTime(drUserInfo[keyname[1]]).ToString("yyyy년 MM월 dd일");
					else
						dr["infoContent"] = drUserInfo[keyname[1]];
				else
					dr["infoContent"] = "공개안함";

				dt.Rows.Add(dr);
			}

			datlstUserOpenInfo.DataSource = new DataView(dt);
			datlstUserOpenInfo.DataBind();

			// The reader stays open until here because the self-introduction is read after the
			// table is bound.
			txtSelfIntroduction.Text = drUserInfo["SelfIntroduction"].ToString();
			drUserInfo.Close();
		}

		#region Web Form 디자이너에서 생성한 코드
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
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
		#region 이벤트 핸들러
		#endregion
	}
}
