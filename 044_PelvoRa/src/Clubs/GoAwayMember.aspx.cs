/*
 * Page that removes a member from a club. On first load it shows the name and self-introduction of
 * the user given in the query string for the given club, and closes with a message if that user is
 * not a club member. The button calls WithdrawalFromClub and maps its return code to one of three
 * closing messages. Both ids are read again from the request on every load, so the click handler
 * uses the query values.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Clubs
{
	/// <summary>
	///		GoAwayMember에 대한 요약 설명입니다.
	/// </summary>
    public class GoAwayMember : System.Web.UI.Page
	{
        protected Button btnGoAway;
        protected TextBox txtSelfintroduction;
        protected Label lblName;

        int _clubId;
        string _userId;

		private void Page_Load(object sender, System.EventArgs e)
		{
            _clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
            // An empty string is passed as the fallback for the user id.
            _userId = CommonMethods.RequestStr(Request.Params["userId"], "");

            // Member data is loaded only on the first request; on postback the controls keep their
            // view-state values.
            if(!IsPostBack)
            {
                ClubsDB objClbDB = new ClubsDB();
                SqlDataReader dr = objClbDB.GetClubUserInfo(_clubId, _userId);
                try
                {
                    if(dr.Read())
                    {
                        lblName.Text = dr["Name"].ToString();
                        txtSelfintroduction.Text = dr["SelfIntroduction"].ToString();
                    }
                    else
                        CommonMethods.PrintMsgAndClose("클럽회원이 아닙니다.");
                }
                finally
                {
                    dr.Close();
                }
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
		///		디자이너 지원에 필요한 메서드입니다. 
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
            this.btnGoAway.Click += new System.EventHandler(this.btnGoAway_Click);
            this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

        private void btnGoAway_Click(object sender, System.EventArgs e)
        {
            ClubsDB objClbDB = new ClubsDB();

            int RetVal = objClbDB.WithdrawalFromClub(_clubId, _userId);

            // Only -2 and 1 are recognized; any other return value shows the server-error message.
            if(RetVal == -2)
                CommonMethods.PrintMsgAndClose("시삽은 강제탈퇴가 안됩니다.");
            else if(RetVal == 1)
                CommonMethods.PrintMsgAndClose("강제 탈퇴처리 되었습니다.");
            else
                CommonMethods.PrintMsgAndClose("서버오류로 처리실패!");
        }
	}
}
