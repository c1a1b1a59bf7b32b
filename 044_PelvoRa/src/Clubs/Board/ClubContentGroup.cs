/*
 * Shows one group of board posts inside a club page and rewrites the page URL as the visitor opens
 * or closes posts in that group. Page_Load loads the board settings for the TableId in the query
 * string, keeping them in the cache and in Context.Items. It then binds ContentList to the group's
 * PIDs and GroupList to a table of posts built by CreateDataSource. The URL helpers edit the
 * "&groupN=MID:pid,pid&" query parameter for this group. The ItemCommand handler redirects to the
 * edit or reply page, or deletes a post and returns to the rewritten URL.
 */
namespace PelvoRa.Clubs.Board
{
	using System;
	using System.Data;
	using MyWebLibs.ServerControls;
	using System.Collections;
	using MyWebLibs.Utilities;
	using System.Text;
	using MyWebLibs.Properties;
	using System.Text.RegularExpressions;
	using MyWebLibs.DataAccess;
	using System.Data.SqlClient;
	using PelvoRa.Components;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI;

	public abstract class ClubContentGroup : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.DataList GroupList;
		protected System.Web.UI.WebControls.DataList ContentList;

		/// <summary>
		/// Must be assigned before Load runs, because Page_Load reads its PIDs and MID without a
		/// null check.
		/// </summary>
		MidGroup _groupInfo;

		public MidGroup GroupInfo
		{
			get{return _groupInfo;}
			set	{_groupInfo = value;}
		}



		/// <summary>
		/// Filled in Page_Load; CreateDataSource, GetDeletedUri and the Delete branch can rely on
		/// it because binding and postback command events run after Load.
		/// </summary>
		PelvoRa.Components.BoardClubInfo _blInfo;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// A missing TableId converts to 0, so the lookup and cache key use table 0 rather than
			// failing here.
			int tableId = Convert.ToInt32(Request.Params["TableId"]);
			_blInfo = (BoardClubInfo)GetObjectFromCache("BoardClubTableInfo" + tableId);
			if(_blInfo == null)
			{
				BoardClubDB dbAdmin = new BoardClubDB();
				_blInfo = dbAdmin.GetBoardInfo(tableId);
				SetObjectToCache("BoardClubTableInfo" + tableId, _blInfo, 30);
			}
			// The ItemCommand handler reads the board settings back from Context.Items under this
			// key.
			Context.Items["_blInfo"] = _blInfo;

			ContentList.DataSource = _groupInfo.PIDs;
			ContentList.DataBind();

			GroupList.DataSource = CreateDataSource();
			GroupList.DataBind();

			// 버튼이벤트시 실행되어서 쿼리를 다시 날리지 못하기때문에
			if(IsPostBack)
				Context.Items[_groupInfo.MID.ToString()] = _groupInfo;
		}

		/// <summary>
		/// Returns the current URL with this group's PID list replaced by the single pid; with MID
		/// 5 and pid "9", "...&amp;group2=5:3,7" becomes "...&amp;group2=5:9&amp;".
		/// </summary>
		protected string GetContentUri(string pid)
		{
			string strUri = Request.RawUrl;
			string pattern = @"&group\d+=" + _groupInfo.MID.ToString() + ":[^&]+&";
			string newUri = "";
			Regex r = new Regex(pattern);
			// The pattern needs a closing '&', so one is appended when the group parameter is last
			// in the URL.
			if(strUri[strUri.Length-1] != '&')
				strUri += "&";

			Match m = r.Match(strUri);
			//&group2=2,3&
			if(m.Success)	// 있으면 	
			{	
				string key = "=" + _groupInfo.MID.ToString() ;
				// Keeps the match only up to and including "=MID", e.g. "&group2=5", so the old
				// PID list is dropped before the new one is appended.
				string matchstr = m.Value.Substring(0, m.Value.IndexOf(key) + key.Length);
				matchstr = matchstr + ":" + pid.ToString() + "&" ;


				newUri = r.Replace(strUri, matchstr);
			}
			else 
			{				
				throw new Exception("Uri 파라메터 형식이 잘못되었습니다.");
			}	
			return newUri;
		}


		/// <summary>
		/// DataSource로 DataTable을 리턴
		/// </summary>
		/// <returns></returns>
		ICollection CreateDataSource()
		{
			// Create data for the DataList control.
			DataTable dt = new DataTable();
			DataRow dr;

			// Define the columns of the table.
			dt.Columns.Add(new DataColumn("PID", typeof(int)));
			dt.Columns.Add(new DataColumn("Subject", typeof(string)));
			dt.Columns.Add(new DataColumn("Writer", typeof(string)));
			dt.Columns.Add(new DataColumn("Viewed", typeof(int)));
			dt.Columns.Add(new DataColumn("RegDate", typeof(string)));
			dt.Columns.Add(new DataColumn("Space", typeof(string)));
			dt.Columns.Add(new DataColumn("IsNew", typeof(bool)));
			dt.Columns.Add(new DataColumn("CommandArgument", typeof(string)));
			

			PelvoRa.Components.BoardClubDB db = new PelvoRa.Components.BoardClubDB ();
			// The reader's columns are used by position: 0 PID, 1 subject, 2 writer, 3 view count,
			// 4 date, 5 email, 6 indent depth.
			SqlDataReader rs = db.GetListByMid( _blInfo.BBSTable, _groupInfo.MID);
		
			DateTime createdDate ;
			string email;
			string space;
			int j;
			while (rs.Read())
			{
				dr = dt.NewRow();
				dr[0] = rs.GetInt64(0);
				dr[1] = rs.GetString(1);
				dr[2] = HttpUtility.HtmlEncode(rs.GetString(2));
				dr[3] = rs.GetInt32(3);
				dr[4] = rs.GetDateTime(4).ToString("yyyy년 MM월 dd일");

				createdDate = rs.GetDateTime(4);
				// A post counts as new when it was created within the 24 hours before the server's
				// current time.
				dr[6] = createdDate >= DateTime.Now.AddDays(-1);

				// Builds the row's command argument as "MID:PID", e.g. "5:42" for post 42 in group
				// 5.
				dr[7] = _groupInfo.MID.ToString() + ":" + rs.GetInt64(0).ToString();

				email = rs.GetString(5);
				if(email != null && email != string.Empty)
					dr[2] = "<a href=\"mailto:" + HttpUtility.HtmlEncode(email) + "\">" + dr[2] + "</a>";

				space = "";
				// Each level of depth adds two non-breaking spaces, e.g. depth 2 gives four, so
				// replies appear indented under their parent.
				for(j=0; j<rs.GetInt32(6); j++)
					space += "&nbsp;&nbsp;";
				dr[5] = space;
				
				dt.Rows.Add(dr);
			}
			rs.Close();

			


			DataView dv = new DataView(dt);
			return dv;
		}


		#region 웹 폼 디자이너에서 생성한 코드입니다.
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메소드입니다.
		/// 이 메소드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

			this.ContentList.ItemCommand += new DataListCommandEventHandler (this.ContentList_ItemCommand);
		}

		/// <summary>
		/// Removes pid from group mid's list in the current URL; "&amp;group2=5:3,7,9&amp;" with
		/// pid "7" becomes "&amp;group2=5:3,9&amp;", and a list left empty removes the whole
		/// parameter.
		/// </summary>
		protected string GetDeletedUri(string pid, string mid)
		{
			string strUri = Request.RawUrl;
			string pattern = @"&group\d+=" + mid + ":[^&]+&";
			string newUri = "";
			Regex r = new Regex(pattern);
			if(strUri[strUri.Length-1] != '&')
				strUri += "&";

			Match m = r.Match(strUri);
			//&group2=2,3&
			if(m.Success)	// 있으면 	
			{	
				// 제거한 PID 리스트를 만들어 준다.
				string matchValue = m.Value;
				// Splitting on ':' leaves the PID list in strs[1] with the trailing '&', which is
				// stripped before splitting on commas.
				string[] strs = matchValue.Split(':');
				string[] pids = strs[1].Replace("&","").Split(',');
				string newPidStr = "";	// 제거된 pid리스트
				foreach(string p in pids)
					if(p != pid)	// 즉 id가 일치하는 것 이외에 모두 리스트에 추가한다.
						newPidStr += "," + p;
				

				if(newPidStr.Length > 0)
				{
					// Drops the leading comma that the loop puts before every kept PID.
					newPidStr = newPidStr.Substring(1);
					string key = "=" + mid ;
					string matchstr = m.Value.Substring(0, m.Value.IndexOf(key) + key.Length);
					matchstr = matchstr + ":" + newPidStr + "&" ;


					
					newUri = r.Replace(strUri, matchstr);
				}
				else
					newUri = r.Replace(strUri, "&");

				// 남아있는 그룹이 없는 경우 기본값으로 돌려준다.
				pattern = @"&group\d+=\d+:[^&]+&";
				r = new Regex(pattern);
				m = r.Match(newUri);
				if(!m.Success)
				{
					// When no group parameter is left, the visitor is sent to the board list page,
					// with page defaulting to "0" and the same clubId and TableId.
					newUri = GetLink(_blInfo.BBSPageNameList);
					string bbsPageParam = "&page=" + CommonMethods.RequestStr(Request.Params["page"], "0");
					string TableIdQueryString = "&TableId=" + Request.Params["TableId"].ToString() ;
					string clubId = "&clubId=" + Request.Params["clubId"].ToString() ;
					newUri = newUri  + bbsPageParam + clubId + TableIdQueryString;

				}
			}	
			else
			{				
				throw new Exception("Uri 파라메터 형식이 잘못되었습니다.");
			}	

			return newUri;			
		}



		#endregion

		/// <summary>
		/// The command argument is split on ':'; Edit and Reply use the first part as pid and the
		/// second as TableId, and Delete uses all three parts. Command names other than these three
		/// are ignored.
		/// </summary>
		private void ContentList_ItemCommand(object source, DataListCommandEventArgs e)
		{
			string cmdName = e.CommandName;
			string cmdArgu = e.CommandArgument.ToString();
			string[] strs = cmdArgu.Split(':');


			int intClubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			BoardClubInfo blInfo = (BoardClubInfo)Context.Items["_blInfo"];
			switch(cmdName)
			{
				case "Edit":
					// Replaces '&' with '$' and '=' with '^' so the whole current URL travels as
					// one "before" value; ClubEdit reverses this.
					string before = Request.RawUrl.Replace("&", "$").Replace("=", "^");
					string strPid = "pid=" + strs[0];
					string genParam = ClubsUtil.GetGenParam();
					Response.Redirect(GetLink(blInfo.BBSPageNameEdit) +  "&" + strPid + "&" + genParam + "&TableId=" + strs[1]
						+ "&clubId=" + intClubId + "&before=" + before);
					break;
				case "Delete":
					// 클럽 관리자인지 검사한다.
					ClubInfo clubInfo =  ClubsUtil.GetClubInfo(this, intClubId);
					// Only users who pass the club's authority check can delete; others get a
					// message and no deletion.
					if(! ClubsUtil.CheckUserAuthorityForGongJi(this.Page.User.Identity.Name, clubInfo , _blInfo))
					{
						CommonMethods.PrintMsgBack("클럽 관라자만 사용할 수 있습니다.");
						break;
					}

					BoardClubDB db =new BoardClubDB();
					// DeleteOne reports -1 when the post still has replies and -2 on a deletion
					// error.
					int returnValue = db.DeleteOne(strs[2], int.Parse(strs[1]), int.Parse(strs[0]));
					if(returnValue == -1)
						CommonMethods.PrintMsgBack("딸린글이 있어서 지울수가 없습니다.");
					else if(returnValue == -2)
						CommonMethods.PrintMsgBack("게시물 삭제 중 에러가 발생했습니다.");

					// GetDeletedUri takes the pid first and the group id second, so the parts are
					// passed in that order.
					Response.Redirect(GetDeletedUri(strs[1], strs[0]));
					break;
				case "Reply":
					string before1 = Request.RawUrl.Replace("&", "$").Replace("=", "^");
					string strPid1 = "pid=" + strs[0];
					string genParam1 = ClubsUtil.GetGenParam();
					Response.Redirect(GetLink(blInfo.BBSPageNameReply) +  "&" + strPid1 + "&" + genParam1
					+ "&clubId=" + intClubId + "&TableId=" + strs[1] + "&before=" + before1);
					break;
			}
		}
	}
}
