/*
 * A page for the sysop that lists members waiting for approval in the club given by clubId.
 * IsClubSysop compares the club's SysopID from GetClub with the logged-in name. The check runs on
 * first load and again in each grid handler, because postbacks skip the first-load branch. Paging
 * sets the new page index and rebinds. An item command approves the user in CommandArgument
 * through UserAgreement, then reloads the list.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI.WebControls;

using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.Clubs
{
	/// <summary>
	///		waitingUserList에 대한 요약 설명입니다.
	/// </summary>
	public class WaitingUserList : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid datgrdWaitingUsers;

		protected int _clubId;

		private void Page_Load(object sender, System.EventArgs e)
		{
			_clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);

			if (!IsPostBack)
			{
				// 사용자 ID를 이용해 시삽 검사
				if (!IsClubSysop())
				{
					CommonMethods.PrintMsgAndClose("시삽만 이용할 수있는 페이지 입니다.");
				}
				else
					BindData();
			}
		}

		private bool IsClubSysop()
		{
			ClubsDB clubsDB = new ClubsDB();

			// 클럽 정보 출력
			SqlDataReader reader2 = clubsDB.GetClub(_clubId);

			reader2.Read();

			string clubUser = reader2["SysopID"].ToString();

			reader2.Close();

			// This is a plain string equality, so it is case-sensitive.
			return clubUser == this.Page.User.Identity.Name;
		}

		private void BindData()
		{
			ClubsDB clubsDB = new ClubsDB();

			// 사용자 개인 정보 출력
			DataSet data = clubsDB.GetWaitingUsers(_clubId);

			// Only the first table of the DataSet from GetWaitingUsers is shown.
			datgrdWaitingUsers.DataSource = data.Tables[0].DefaultView;
			datgrdWaitingUsers.DataBind();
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
			this.datgrdWaitingUsers.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdWaitingUsers_ItemCommand);
			this.datgrdWaitingUsers.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.datgrdWaitingUsers_PageIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void datgrdWaitingUsers_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			if (!IsClubSysop())
			{
				CommonMethods.PrintMsgAndClose("시삽만 이용할 수있는 페이지 입니다.");
				return;
			}

			// The page index must be set before BindData so the grid renders the requested page.
			datgrdWaitingUsers.CurrentPageIndex = e.NewPageIndex;
			BindData();
		}

		private void datgrdWaitingUsers_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			if (!IsClubSysop())
			{
				CommonMethods.PrintMsgAndClose("시삽만 이용할 수있는 페이지 입니다.");
				return;
			}

			// The grid row's command argument carries the waiting user's id.
			string userId = e.CommandArgument.ToString();

			ClubsDB clubsDB = new ClubsDB();
			clubsDB.UserAgreement(_clubId, userId);

			// The data is fetched again after approval so the grid shows the changed waiting list.
			DataSet data = clubsDB.GetWaitingUsers(_clubId);

			datgrdWaitingUsers.DataSource = data.Tables[0].DefaultView;
			datgrdWaitingUsers.DataBind();
		}
	}
}
