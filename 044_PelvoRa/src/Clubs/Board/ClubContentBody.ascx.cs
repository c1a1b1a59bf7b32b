/*
 * Shows a list of post groups taken from the query parameters group0, group1 and so on, each in
 * the form "mid:pid1,pid2,...". On the first load they are parsed into MidGroup objects, and on
 * postbacks the list comes back from ViewState. At PreRender the current URL is stored in the
 * session for ClubContent's view counting. If any group has a non-zero ChangedPID, the query is
 * rebuilt from the groups and the browser is redirected; otherwise the list is saved to ViewState
 * for the next postback.
 */
namespace PelvoRa.Clubs.Board
{
	using System;
	using System.Collections;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using PelvoRa.Components;
	using MyWebLibs.Utilities;
	using MyWebLibs;
	
	/// <summary>
	///		ClubContentBody에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ClubContentBody : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.DataList BodyList;
		protected System.Web.UI.WebControls.Panel pnlHeader;

		private BoardClubInfo _blInfo;
		private ArrayList _parsedParams; //파라미터 파스날려놓은것

		#region 컨트롤페이지 프라퍼티

		// 그룹별 현재 페이지값 저장
		public string ReturnPage
		{
			// The value is kept in ViewState, and "0" is returned while it has never been set.
			get{object o = this.ViewState["returnPage"]; return o==null?"0":(string)o;}
			set{this.ViewState["returnPage"]=value;}
		}
		// 초기 검색시간
		public string SearchTime
		{
			get{object o = this.ViewState["searchTime"]; return o==null?"0":(string)o;}
			set{this.ViewState["searchTime"]=value;}
		}
		// 쿼리믹스가 수행된 여러개의 쿼리들을 QueryMix 매니저에게 전달할 SQL 들 (Group[X].SqlToQueryMix 의 목록)
		public string SearchSqls
		{
			// This also reads "0" when unset, even though the first load stores "" when no sqls
			// parameter is present.
			get{object o = this.ViewState["searchSqls"]; return o==null?"0":(string)o;}
			set{this.ViewState["searchSqls"]=value;}
		}
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
			int tableId = CommonMethods.RequestInt(Request.Params["TableId"],-1);
			// The entry is removed first, so the lookup below is expected to miss and board info
			// is re-read and re-cached on each load.
			RemoveObjectCache("BoardClubTableInfo"+tableId);
			_blInfo = (BoardClubInfo)GetObjectFromCache("BoardClubTableInfo"+tableId);
			if (_blInfo==null)
			{
				BoardClubDB blBoard = new BoardClubDB(); 
				_blInfo=blBoard.GetBoardInfo(tableId);
				SetObjectToCache("BoardClubTableInfo"+tableId,_blInfo,30);
			}

			//보드헤드 초기화
			pnlHeader.Style["text-align"]="center";
			// Display type 0 shows the subject in bold 16px, 1 shows an image, and 2 inserts
			// stored HTML. Any other value leaves the header empty apart from centring.
			switch(_blInfo.BBSDisplayType)
			{
				case 0:pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSSubject));
					pnlHeader.Style["font-size"]="16px";
					pnlHeader.Style["font-weight"]="bold";
					break;
				case 1:pnlHeader.Controls.Add( 
						   new LiteralControl("<img src='"+_blInfo.BBSImage+"' />")); break;
				case 2:pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSHtml));break;
			}


			if (!IsPostBack)
			{
				ReturnPage = CommonMethods.RequestStr(Request.Params["page"],"0");
				SearchTime = CommonMethods.RequestStr(Request.Params["searchtime"],"0");
				SearchSqls = CommonMethods.RequestStr(Request.Params["sqls"],"");			
				
				int i = 0;
				_parsedParams = new ArrayList();
				// Parsing stops at the first missing index, so with group0, group1 and group3
				// present, group3 is ignored.
				while(Request.Params["group"+i]!=null)
				{
					// For example, "12:5,7" gives MidGroup(12,5) and then AddPid(7). A value
					// without exactly one colon throws, and non-numeric parts make Convert throw
					// FormatException.
					string[] mid_pids = Request.Params["group"+i].Split(':');
					if (mid_pids.Length!=2)
						throw new Exception("group"+i+"의 형식이 올바르지 않습니다.");
					string[] pids = mid_pids[1].Split(',');
					if (mid_pids.Length<1)
						throw new Exception("group"+i+"의 형식이 올바르지 않습니다.");
					MidGroup mg = new MidGroup(Convert.ToInt32(mid_pids[0]),Convert.ToInt32(pids[0]));
					for(int j=1;j<pids.Length;j++)
						mg.AddPid(Convert.ToInt32(pids[j]));
					_parsedParams.Add(mg);
					i++;
				}
			}
			else
				_parsedParams=(ArrayList)ViewState["parsedParams"];

			// The list is bound on every request, including postbacks, from whichever source
			// filled _parsedParams.
			BodyList.DataSource=_parsedParams;
			BodyList.DataBind();
		}
		#region 웹폼 디자이너에서 생성한 코드입니다.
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
			this.BodyList.PreRender += new System.EventHandler(this.BodyList_PreRender);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// The last group with a non-zero ChangedPID wins, and every group's ChangedPID is reset to
		/// 0 while scanning.
		/// </summary>
		private void BodyList_PreRender(object sender, System.EventArgs e)
		{
			//증가시키지 않아야 할 상황
			//1. 글이 텍스트편집기 방식에 의해 입력됬을때는 증가시키면안됨
			//2. 이전에 보았던 글로 되돌아왔을때는... 증가시키면 안됨
			
			//텍스트내용페이지에서 증가하지 않도록..
			Session["ClubForVistedIncrease"] = Request.RawUrl;

			int pp = 0;
			foreach(MidGroup mg in _parsedParams)
				if (mg.ChangedPID!=0)
				{
					pp=mg.ChangedPID;
					mg.ChangedPID=0;
				}
			if (pp!=0)
			{
				string gs = "";
				int i = 0;
				// Groups (12: 5,7) and (13: 9) become "&group0=12:5,7&group1=13:9"; Substring(1)
				// drops the leading comma.
				foreach(MidGroup mg in _parsedParams)
				{
					// &gX=mid:1,2,3 형식
					string pids = "";
					foreach(int p in mg.PIDs)
						pids = pids + "," + p;
					pids = pids.Substring(1);
					gs = gs + "&group"+i+"="+mg.MID+":"+pids;
					i++;
				}
				// Everything in RawUrl before "&group0" is kept and the rebuilt groups are
				// appended, so the URL must carry group0 after an ampersand.
				gs = Request.RawUrl.Substring(0,Request.RawUrl.IndexOf("&group0"))+gs;
				// After a redirect the list is not saved to ViewState, and the next request parses
				// it again from the query.
				Response.Redirect(gs);
			}
			else
				ViewState["parsedParams"]=_parsedParams;
		}
	}

	/// <summary>
	/// 그룹내에서 MID 값이 동일한 객체들을 하나의 그룹으로 가짐
	/// </summary>
	[Serializable]
	public sealed class MidGroup
	{
		#region 프라퍼티
		/// <summary>
		/// MidGroup is marked Serializable so the list of groups can be stored in ViewState.
		/// </summary>
		private int _mid;
		private ArrayList _pids;
		/// <summary>
		/// Zero means unchanged; BodyList_PreRender treats any other value as a request to
		/// redirect.
		/// </summary>
		private int _changedPid;
		public int ChangedPID{get{return _changedPid;}set{_changedPid=value;}}
		public int Count{get{return _pids.Count;}}
		public ArrayList PIDs{get{return _pids;}}
		public int MID{get{return _mid;}}
		#endregion

		/// <summary>
		/// Each group starts with one PID, so PIDs is never empty and the rebuilt "mid:pids" part
		/// always has a value.
		/// </summary>
		public MidGroup(int mid,int pid)
		{
			_mid=mid;
			_pids= new ArrayList();
			_pids.Add(pid);
			_changedPid=0;
		}
		public void AddPid(int pid)
		{
			_pids.Add(pid);
		}
	}
}
