/*
 * Shows one group of posts: GroupList lists the group's post headers, and ContentList is bound to
 * the group's ids to show the full posts. The container must assign GroupInfo before Load.
 * Page_Load resolves the board settings through the shared cache and stores them in
 * Context.Items["_blInfo"] for ContentList_ItemCommand to read. The query string carries each open
 * group as "&groupN=groupId:id1,id2,...". GetContentUri and GetDeletedUri rewrite that value, and
 * the edit, reply and delete commands from the posts end in a redirect.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using System.Text.RegularExpressions;

using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.NewStudy.Lacture
{
	/// <summary>
	///		LactureContentGroup에 대한 요약 설명입니다.
	/// </summary>
	public abstract class LactureContentGroup : PortalModuleControlEx
	{
		/// <summary>
		/// Bound to a table of post headers built by CreateDataSource.
		/// </summary>
		protected DataList GroupList;
		/// <summary>
		/// Bound to the group's id collection; its item commands arrive in ContentList_ItemCommand.
		/// </summary>
		protected DataList ContentList;

		private GroupInfo _groupInfo;
		private BoardLactureInfo _blInfo;
		public GroupInfo GroupInfo
		{
			get { return _groupInfo; }
			set { _groupInfo = value; }
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Uses only the query string, where LactureContent and LactureEdit use Request.Params.
			int tableId = Convert.ToInt32(Request.QueryString["TableId"]);
			
			_blInfo = (BoardLactureInfo)GetObjectFromCache(
				"BoardLactureTableInfo" + tableId);

			if(_blInfo == null)
			{
				BoardLactureDB dba = new BoardLactureDB();

				_blInfo = dba.GetBoardInfo(tableId);
				SetObjectToCache(
					"BoardLactureTableInfo" + tableId ,
					_blInfo , 30);
			}

			// ContentList_ItemCommand reads the board settings from here instead of from _blInfo.
			this.Context.Items["_blInfo"] = _blInfo;			

			ContentList.DataSource = _groupInfo.IDs;
			ContentList.DataBind();

			
			GroupList.DataSource = CreateDataSource(); 
			GroupList.DataBind();

			// On postback the group is also published under its id string, for other controls in
			// the same request.
			if(IsPostBack)
				this.Context.Items[_groupInfo.GroupID.ToString()] = _groupInfo;
		}

		/// <summary>
		/// Replaces the id list of this group's parameter with the single id. For RawUrl
		/// "/x?a=1&amp;group1=7:3,4" with group 7 and id 9, a trailing &amp; is added, the match
		/// "&amp;group1=7:3,4&amp;" is cut to "&amp;group1=7", and the result is
		/// "/x?a=1&amp;group1=7:9&amp;". The parameter must be preceded by "&amp;", or an exception
		/// is thrown.
		/// </summary>
		protected string GetContentUri(string id)
		{
			string oldUri = Request.RawUrl;
			string searchPat = @"&group\d+=" + _groupInfo.GroupID.ToString() + @":[^&]+&";
			string newUri = "";
			
			Regex r = new Regex(searchPat);

			// The pattern needs a closing "&", so a URL whose last parameter is the group one
			// still matches.
			if(oldUri[oldUri.Length - 1] != '&')
				oldUri += "&";

			Match m = r.Match(oldUri);

			if(m.Success)
			{
				// new value
				string searchArg = "=" + _groupInfo.GroupID.ToString();
				
				string addStr = m.Value.Substring(0, m.Value.IndexOf(searchArg) + searchArg.Length);
				addStr = addStr + ":" + id.ToString() + "&";
				
				newUri = r.Replace(oldUri, addStr);
			}
			else
				throw new Exception("Uri 파라메터 형식이 잘못되었습니다.");

			return newUri;
		}

		/// <summary>
		/// Builds one row per post in the group, with display-ready strings, and returns a DataView
		/// over the table.
		/// </summary>
		private ICollection CreateDataSource()
		{
			DataTable dt = new DataTable();

			dt.Columns.Add(new DataColumn("ID", typeof(int)));
			dt.Columns.Add(new DataColumn("Subject", typeof(string)));
			dt.Columns.Add(new DataColumn("Writer", typeof(string)));
			dt.Columns.Add(new DataColumn("Viewed", typeof(int)));
			dt.Columns.Add(new DataColumn("RegDate", typeof(string)));
			dt.Columns.Add(new DataColumn("Space", typeof(string)));
			dt.Columns.Add(new DataColumn("IsNew", typeof(bool)));
			dt.Columns.Add(new DataColumn("CommandArgument", typeof(string)));

			DataRow dr;

			BoardLactureDB dba = new BoardLactureDB();
			SqlDataReader sdr = dba.GetListByGroupID(
				_blInfo.BBSTable,
				_groupInfo.GroupID );
			
			while(sdr.Read())
			{
				dr = dt.NewRow();

				dr[0] = sdr.GetInt64(0);
				dr[1] = Server.HtmlEncode(sdr.GetString(1));
				dr[2] = Server.HtmlEncode(sdr.GetString(2));
				dr[3] = sdr.GetInt32(3);
				// Date only; the time of day is dropped.
				dr[4] = sdr.GetDateTime(4).ToString("yyyy년 MM월 dd일");
				
				DateTime registeredDate = sdr.GetDateTime(4);
				// A post counts as new when it was registered within the last 24 hours of server
				// time.
				dr[6] = (registeredDate >= DateTime.Now.AddDays(-1));
				// Layout is groupId:postId, for example "7:42".
				dr[7] = _groupInfo.GroupID.ToString() + ":" + sdr.GetInt64(0).ToString();
				
				string mail = sdr.GetString(5);
				// The writer, already encoded, is wrapped in a mailto link when column 5 holds a
				// non-empty address.
				if(mail != null && mail != string.Empty)
					dr[2] = "<a href=\"mailto:" + Server.HtmlEncode(mail) + "\">" + dr[2] + "</a>";

				string prefix = "";
				// Indents replies by two &nbsp; per level from column 6, so depth 2 gives four.
				for(int i = 0; i < sdr.GetInt32(6); i++)
					prefix += "&nbsp;&nbsp;";
				dr[5] = prefix;

				dt.Rows.Add(dr);
			}
			sdr.Close();
			
			DataView dv = new DataView(dt);
			return dv;
		}

		#region 웹 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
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
			this.ContentList.ItemCommand += new System.Web.UI.WebControls.DataListCommandEventHandler(this.ContentList_ItemCommand);

		}
		#endregion
		
		/// <summary>
		/// Removes one id from the group's parameter. For "&amp;group1=7:3,4&amp;" and id "3",
		/// splitting on ":" gives "3,4&amp;", which leaves "4", and the parameter becomes
		/// "&amp;group1=7:4&amp;". If no id is left, the parameter collapses to "&amp;". If no
		/// group parameter remains at all, the list page URL is returned, with page (default "0")
		/// and TableId. Ids are compared as exact strings.
		/// </summary>
		protected string GetDeletedUri(string id, string groupId)
		{
			string oldUri = Request.RawUrl;
			string searchPat = @"&group\d+=" + groupId + @":[^&]+&";
			string newUri = "";

			Regex r = new Regex(searchPat);
			
			/// <param name="oldUri">
			/// "A=B&"패턴을 추가하여 오른쪽 마지막 문자까지 validate해야 한다
			/// 그래서 &로 끝나지 않는 uri를 &로 끝나게 해준다
			/// uri에 &가 한개도 없더라도 충족된다.
			/// </param>
			if(oldUri[oldUri.Length - 1] != '&')
				oldUri += "&";
			
			Match m = r.Match(oldUri);
			
			if(m.Success)
			{
				// id정보를 얻는다. (old value을 구함)
				string[] tmp = m.Value.Split(":".ToCharArray());

				string[] idList = tmp[1].Replace("&","").Split(",".ToCharArray());

				string newValue = "";
				foreach(string v in idList)
					if(v != id)
						newValue += "," + v;

				if(newValue.Length > 0)
				{
					newValue = newValue.Substring(1); // 맨 앞의 ","를 제거
				
					// new value
					string searchArg = "=" + groupId;
				
					string addStr = m.Value.Substring(0, m.Value.IndexOf(searchArg) + searchArg.Length);
					addStr = addStr + ":" + newValue + "&";

					newUri = r.Replace(oldUri, addStr);
				}
				else
					newUri = r.Replace(oldUri, "&");

				// Checks for any group parameter, not only this group's.
				r = new Regex(@"&group\d+=\d+:[^&]+&");
				m = r.Match(newUri);
				if(!m.Success)  // 전체 다 지운 경우
				{
					// 글목록 화면으로
					newUri = GetLink(_blInfo.BBSPageNameList);
					
					string page     = "&page="    + CommonMethods.RequestStr(Request.QueryString["page"],"0");
					string tableid  = "&TableId=" + Request.QueryString["TableId"].ToString();
					
					newUri = newUri + page + tableid; 
				}
			}
			else
				throw new Exception("Uri 파라메터 형식이 잘못되었습니다.");

			return newUri;
		}

		private void ContentList_ItemCommand(object source, System.Web.UI.WebControls.DataListCommandEventArgs e)
		{
			string cmd  = e.CommandName;
			string arg	= e.CommandArgument.ToString();
			string[] args = arg.Split(":".ToCharArray());

			BoardLactureInfo blInfo
				= (BoardLactureInfo)this.Context.Items["_blInfo"];
			
			switch (cmd)
			{
				case "Edit":
					// Maps & to $ and = to ^ so the whole URL fits in one "before" value;
					// LactureEdit maps them back.
					string tmp	= Request.RawUrl.Replace("&","$").Replace("=","^");
					string tmp2 = "id=" + args[0];
					string tmp4 = LactureUtil.GetGenParam();
					string tmp3 = "&before=" + tmp;

					// For Edit the argument is postId:BBSID, so args[1] becomes TableId.
					Response.Redirect(GetLink(blInfo.BBSPageNameEdit) 
						+ "&" + tmp2 
						+ "&" + tmp4 
						+ "&TableId=" + args[1] 
						+ tmp3 );
					
					break;

				case "Delete":
					/// <summary>BoardLactureDB에서 게시물 삭제(실제 게시물 삭제)</summary>
					BoardLactureDB dba = new BoardLactureDB();
					// The argument is groupId:postId:table, so this passes the table, the post id
					// and the group id.
					int result = dba.DeleteOne(
						args[2],
						int.Parse(args[1]),
						int.Parse(args[0])	);

					// Result -1 and result -2 each show their own message through PrintMsgBack
					// before the redirect below.
					if(result == -1)
						CommonMethods.PrintMsgBack("딸린글이 있어서 지울수가 없습니다.");
					else if(result == -2)
						CommonMethods.PrintMsgBack("게시물 삭제 중 에러가 발생했습니다.");
					
					/// <summary>그룹 목록 새로고침(Group List 새로고침)</summary>
					Response.Redirect(GetDeletedUri(args[1], args[0]));
					
					break;
                    
				// Same as Edit but goes to the reply page.
				case "Reply":
					string tmp_b	= Request.RawUrl.Replace("&","$").Replace("=","^");
					string tmp2_b	= "id=" + args[0];
					string tmp4_b	= LactureUtil.GetGenParam();
					string tmp3_b   = "&before=" + tmp_b;

					Response.Redirect(GetLink(blInfo.BBSPageNameReply) 
						+ "&" + tmp2_b 
						+ "&" + tmp4_b 
						+ "&TableId=" + args[1] 
						+ tmp3_b );

					break;

				default:
					break;
			}
		}
	}
}
