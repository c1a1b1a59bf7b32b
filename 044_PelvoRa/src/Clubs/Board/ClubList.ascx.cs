/*
 * Shows one page of a club board's posts in a paged grid, and keeps a stack of search filters in
 * session. Page_Load reads TableId and clubId, loads the board settings from the cache or the
 * database, builds the header and registers the client scripts. On first load it calls Rebind,
 * which binds CreateDataSource's DataView to ClubGrid. ClubGrid_ItemDataBound adds each row's
 * checkbox to a client array, and MakeClubContentParam groups the checked rows into group
 * parameters. Search pushes a LIKE condition onto the session stack and the previous-search button
 * pops the top one; both then rebind.
 */
using System;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using PelvoRa.Components;
using MyWebLibs.ServerControls;
using MyWebLibs.Utilities;

namespace PelvoRa.Clubs.Board
{
	public abstract class ClubList : PortalModuleControlEx
	{
		protected PagerSkinGrid ClubGrid;
		/// <summary>
		/// Holds "page=N" with the zero-based grid page, set in ClubGrid_PreRender;
		/// MakeClubContentParam appends its value to the content URL.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden ClubParams;
		protected System.Web.UI.WebControls.Image NewImage;
		protected System.Web.UI.HtmlControls.HtmlInputText txtSearch;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstSearchType;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.Button btnSearch;
		protected System.Web.UI.WebControls.Button btnPrevSearch;
		protected System.Web.UI.WebControls.Label lblSqlConditions;
		protected System.Web.UI.WebControls.CheckBox RowCheckbox;
		protected System.Web.UI.WebControls.Label Space;
		protected System.Web.UI.WebControls.Image Image1;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnWriteNew;
		protected System.Web.UI.WebControls.HyperLink hyplnkEdit;
		protected System.Web.UI.WebControls.Panel pnlHeader;
		private BoardClubInfo _blInfo;
		/// <summary>
		/// Counts rows already added to __ClubListCheckBoxArr; it is capped at the data source's
		/// row count, so a second bind in the same request adds no extra entries.
		/// </summary>
		private int registerArrayCount = 0;

		private int _clubId;

		private void Page_Load(object sender, System.EventArgs e)
		{
			int boardId, tableID;
			// -1 is the fallback handed to RequestInt, and the check below treats it as a missing
			// board id.
			boardId = CommonMethods.RequestInt(Request.Params["TableId"], -1);
			_clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			if (boardId == -1)
			{
				// Returns before _blInfo is loaded, so nothing below this runs without a board id.
				CommonMethods.PrintMsgBack("잘못된 파라메터입니다.");
				return;
			}

			// The "BoardClubTableInfo" + id key is shared with ClubMainFragment and ClubReply; on
			// a miss the settings are read from the database and cached with a lifetime of 30.
			this._blInfo = (BoardClubInfo) GetObjectFromCache ("BoardClubTableInfo" + boardId);

			if (this._blInfo == null)
			{
				BoardClubDB bldb = new BoardClubDB();
				this._blInfo = bldb.GetBoardInfo(boardId);
				this.SetObjectToCache("BoardClubTableInfo" + boardId, this._blInfo, 30);
			}

			// Put user code to initialize the page here
			if (!IsPostBack)
			{
				// The grid binds only on first load; on postbacks the paging and search handlers
				// rebind after they change state.
				Rebind ();
				if (IsEditable)
				{
					hyplnkEdit.Text = "모듈수정" ;
					hyplnkEdit.NavigateUrl = @"/Clubs/Board/EditModules/ClubListEdit.aspx?moduleId=" 
						+ ModuleId + "&clubId=" + this._clubId + "&TableId=" + boardId ;
				}

				pnlHeader.Style["text-align"] = "center";

			}
			// Controls added at run time are not kept across postbacks, so the header is rebuilt
			// on every request: 0 gives bold subject text, 1 an image tag, 2 the stored HTML, and
			// any other value leaves it empty.
			switch (this._blInfo.BBSDisplayType) 
			{

				case 0:					
					pnlHeader.Controls.Add(new LiteralControl(this._blInfo.BBSSubject));
					pnlHeader.Style["font-size"] = "16px";
					pnlHeader.Style["font-weight"] = "bold";
					break;
				case 1:
					pnlHeader.Controls.Add(new LiteralControl("<img src='" + this._blInfo.BBSImage + "' />"));
					break;
				case 2:
					pnlHeader.Controls.Add(new LiteralControl(this._blInfo.BBSHtml));
					break;
				default:
					break;
			}


			ClubInfo ci = ClubsUtil.GetClubInfo(this,this._clubId);
			if (ClubsUtil.CheckUserAuthorityForGongJi(Page.User.Identity.Name, ci, this._blInfo) )
				btnWriteNew.Attributes["onclick"] = @"window.location.href='" + GetLink(_blInfo.BBSPageNameWrite) 
					+ "&TableId=" + boardId + @"&clubId=" + _clubId + "'";
			else
				btnWriteNew.Visible = false;
			// Enter in the search box runs client validation and then fires the same postback as
			// btnSearch; returning false stops the browser's own form submit.
			txtSearch.Attributes["onkeypress"] = @"if (event.keyCode==13 && Page_ClientValidate()) {"
				+ Page.GetPostBackEventReference(btnSearch, "")
				+ @";return false;}";
			// Fills {0} with the content page link and {1} with a getElementById call for
			// ClubParams, so the script's URL becomes link&page=N&group0=...&.
			makeClubContentParamScript = string.Format(makeClubContentParamScript,
				GetLink(_blInfo.BBSPageNameContent) + "&TableId=" + boardId  + "&clubId=" + this._clubId, 
				@"document.getElementById(""" + ClubParams.ClientID + @"""" + ")");
			Page.RegisterClientScriptBlock("makeClubContentParamScript", makeClubContentParamScript);
			// Drops a trailing slash so the script path has a single slash: ApplicationPath "/"
			// gives "" and a src of "/Include/DreamweaverScript.js".
			string appRoot = Request.ApplicationPath;
			if (appRoot[appRoot.Length - 1] == '/')
				appRoot = appRoot.Substring(0, appRoot.Length - 1);
			dreamWeaverScript = string.Format(dreamWeaverScript, appRoot);
			Page.RegisterClientScriptBlock("dreamWeaverScript", dreamWeaverScript);
			Page.RegisterClientScriptBlock("ClubSqlConditionViewScript", ClubSqlConditionViewScript);
			Session["ClubForVistedIncrease"] = Request.RawUrl;

		}

		public void Rebind()
		{
			this.ClubGrid.DataSource = CreateDataSource();
			DataBind();
		}

		/// <summary>
		/// Reader columns are read by position: 0 PID, 1 subject, 2 writer, 3 views, 4 date, 5
		/// email, 6 thread depth, 7 MID, 8 file flag.
		/// </summary>
		private System.Collections.ICollection CreateDataSource()
		{
			DataTable dt = new DataTable();
			dt.Columns.Add(new DataColumn("PID", typeof(System.Int32)));
			dt.Columns.Add(new DataColumn("No", typeof(System.Int32)));	// 뿌려줄 데이터 테이블 설정에서 No 수정해줌..
			dt.Columns.Add(new DataColumn("Subject", typeof(string)));
			dt.Columns.Add(new DataColumn("Writer", typeof(string)));
			dt.Columns.Add(new DataColumn("Viewed", typeof(System.Int32)));
			dt.Columns.Add(new DataColumn("RegDate", typeof(string)));
			dt.Columns.Add(new DataColumn("Space", typeof(string)));
			dt.Columns.Add(new DataColumn("IsNew", typeof(bool)));
			dt.Columns.Add(new DataColumn("MID", typeof(System.Int32)));
			dt.Columns.Add(new DataColumn("FileCount", typeof(bool)));

			DataRow dr;
			BoardClubDB bldb = new BoardClubDB();
			SqlDataReader slReader;

			int totPage;
			int totRecord;
			int viewPage = ClubGrid.PageSize;
			string sql_condition = GetSqlCondition();
			// Grid page indexes are zero-based and the database calls take one-based pages, hence
			// the + 1; an empty condition selects the unfiltered query.
			if (sql_condition == "")
				slReader = bldb.GetList(_blInfo.BBSTable, ClubGrid.CurrentPageIndex + 1, viewPage, out totRecord, out totPage);
			else
				slReader = bldb.GetListWithWhere(_blInfo.BBSTable, ClubGrid.CurrentPageIndex + 1, viewPage, sql_condition, out totRecord, out totPage);
			ClubGrid.VirtualItemCount = totRecord;

			// 목록의 맨아래 번호 지정 - 전체 수 - (페이지당 목록수 * 현재 페이지)
			int numbering = totRecord - (viewPage * ClubGrid.CurrentPageIndex);
			DateTime dtDT;
			while (slReader.Read())
			{
				dr = dt.NewRow();
				// The Int64 value goes into an Int32 column; the DataRow conversion throws for
				// values beyond Int32 range.
				dr[0] = slReader.GetInt64(0);
				dr[1] = numbering--;
				dr[2] = slReader.GetString(1);
				// The writer is HTML-encoded before it may be wrapped in a mailto link, and the
				// address is encoded as well.
				dr[3] = HttpUtility.HtmlEncode(slReader.GetString(2));
				dr[4] = slReader.GetInt32(3);
				dr[5] = slReader.GetDateTime(4).ToString("yyyy년 MM월 dd일");
				dtDT = slReader.GetDateTime(4);
				string emailto = slReader.GetString(5);
				if( ( emailto != null ) && !(emailto.Equals( string.Empty )) )
					dr[3] = "<a href=\"mailto:" + HttpUtility.HtmlEncode(emailto) + "\">"+dr[3]+"</a>";

				// Marks a post as new when it was posted within the last 24 hours.
				dr[7] = dtDT >= DateTime.Now.AddDays(-1);
				// Thread Space Character Setting
				string space = "";
				dr[8] = slReader.GetInt32(7);
				dr[9] = slReader.GetByte(8) > 0;// 파일첨부기능

				// Each thread level adds two non-breaking spaces, so depth 2 indents the subject
				// by four.
				for (int i = 0; i < slReader.GetInt32(6); i++) space += "&nbsp;&nbsp;";
				dr[6] = space;// 스페이스

				dt.Rows.Add(dr);
			}
			slReader.Close();

			DataView myDataView = new DataView(dt);
			return myDataView;
		}

		/// <summary>
		/// Builds the content link for a grid row from cell 0 and cell 1: cells "5" and "12" give
		/// "...&amp;page=N&amp;group0=12:5".
		/// </summary>
		protected string GetTarget(TableCellCollection oc)
		{
			string id = oc[0].Text;
			string tableid = oc[1].Text;

			string link = GetLink(_blInfo.BBSPageNameContent);
			link += "&TableId=" + _blInfo.BBSID;
			link += "&clubId=" + _clubId;
			link += "&page=" + ClubGrid.CurrentPageIndex;

			string link1 = link;
			link = link1 + "&group0=" + tableid + ":" + id;
			return link;
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			// Shown only while at least one search level is stacked, which keeps
			// RemoveLastSqlCondition from running at level 0.
			btnPrevSearch.Visible = (GetSqlLevel() > 0);

			btnPrevSearch.Attributes["onMouseOver"] = "_BelvoTro_ClubShowSqlConditionViewScript();";
			btnPrevSearch.Attributes["onMouseOut"] = "MM_showHideLayers('dSqlCondition','','hide');";
			lblSqlConditions.Text = GetUserReaderbleSqlCondition();
		}

		#region Web 양식 디자이너에서 생성한 코드
		string dreamWeaverScript = @"
<script language=""JavaScript"" src=""{0}/Include/DreamweaverScript.js"">
</script>
		";

		/// <summary>
		/// Braces are doubled for string.Format. Consecutive checked rows with the same slot 2
		/// value are joined: checked (5,1), (6,1) and (9,2) give
		/// "group0=1:5,6&amp;group1=2:9&amp;".
		/// </summary>
		string makeClubContentParamScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
		<!--

		function MakeClubContentParam()
		{{
			var mid = null;
			var pid = """";
			var groupNum = 0;
			var GroupArr = new Array();
			var param = """";
			var added = false;
	
			for (var i=0;i<__ClubListCheckBoxArr.length;i++)
			{{
				if (__ClubListCheckBoxArr[i][0].checked)
				{{
					if (mid == null)
					{{
						pid = __ClubListCheckBoxArr[i][1];
						mid = __ClubListCheckBoxArr[i][2];
					}}
					else if (mid != __ClubListCheckBoxArr[i][2])
					{{
						GroupArr[groupNum] = ""group"" + groupNum + ""="" + mid + "":"" + pid;
						groupNum++;
						pid = __ClubListCheckBoxArr[i][1];
						mid = __ClubListCheckBoxArr[i][2];
					}}
					else
					{{
						pid += "","" + __ClubListCheckBoxArr[i][1];
					}}
					added = true;
				}}
			}}
	
				if (added)
					GroupArr[groupNum] = ""group"" + groupNum + ""="" + mid + "":"" + pid;
	
				for (var i=0;i<GroupArr.length;i++)
				{{
					param += GroupArr[i] + ""&"";
					//alert(GroupArr[i]);
				}}
				//document.write(param);
				var uri = ""{0}&"" + {1}.value + ""&"" + param;
				//alert(uri);
				window.location.href = uri;
			}}

		//-->
		</SCRIPT>
";

		/// <summary>
		/// Puts the dSqlCondition layer 30px above the cursor and offsets it from the page width
		/// (width 1000 gives left 150); it uses the MM_ helpers from the Dreamweaver include.
		/// </summary>
		string ClubSqlConditionViewScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
		<!--
		function _BelvoTro_ClubShowSqlConditionViewScript()
		{
			x = (document.layers) ? e.pageX : document.body.scrollLeft+event.clientX;
			y = (document.layers) ? e.pageY : document.body.scrollTop+event.clientY;
			MM_changeProp('dSqlCondition','','style.top', y-30 + '','DIV');

			var obj = MM_findObj('dSqlCondition');
			var left = document.body.clientWidth - ((document.body.clientWidth + 700) / 2);
			MM_changeProp('dSqlCondition','','style.left', left + '','DIV');
			MM_showHideLayers('dSqlCondition','','show');
		}
		//-->
</SCRIPT>
		";
		#endregion

		#region 검색기능 처리용

		/// <summary>
		/// A missing session entry makes ToString throw; the catch resets it to "" and the level
		/// reads as 0. A non-numeric value would throw from Convert.
		/// </summary>
		private int GetSqlLevel()
		{
			string sqlLev;

			try { sqlLev = Session["sqlLev"].ToString(); }
			catch { sqlLev = ""; Session["sqlLev"] = ""; }

			if (sqlLev == "") return 0;
			return Convert.ToInt32(sqlLev);
		}

		/// <summary>
		/// Joins sql1..sqlN with " and ": two levels give " where a Like '%x%' and b Like '%y%' ".
		/// </summary>
		private string GetSqlCondition()
		{
			string sqlCond = "";
			int lev = GetSqlLevel();
			if (lev == 0) return "";

			for (int i = 1; i <= lev; i++)
			{
				if (sqlCond == "") sqlCond += Session["sql" + i].ToString();
				else
					sqlCond += " and " + Session["sql" + i].ToString(); 
			}

			return " where " + sqlCond + " ";

		}

		/// <summary>
		/// Builds the hover text as "key=text, key2=text2" from the stored keys and raw search
		/// strings.
		/// </summary>
		private string GetUserReaderbleSqlCondition()
		{
			string sqlCond = "";
			int lev = GetSqlLevel();
			if (lev == 0) return "";

			for (int i = 1; i <= lev; i++)
			{
				if (sqlCond == "") sqlCond += Session["sqlKey" + i].ToString();
				else
					sqlCond += ", " + Session["sqlKey" + i].ToString(); 
				sqlCond += "=" + Session["sqlCondition" + i].ToString();
			}

			return sqlCond;
		}

		/// <summary>
		/// Pushes one level. Only the SQL fragment has single quotes doubled: key "Subject" and
		/// text "it's" give "Subject Like '%it''s%'". The raw text is kept for display, and the key
		/// is inserted unquoted as the column.
		/// </summary>
		private int SaveSqlCondition(string key, string condition)
		{
			int lev = GetSqlLevel();
			lev++;
			string escapedCondition = condition == null ? "" : condition.Replace("'", "''");
			Session["sqlLev"]             = lev;
			Session["sqlKey" + lev]       = key;
			Session["sqlCondition" + lev] = condition;
			Session["sql" + lev]          = key + " Like '%" + escapedCondition + "%'";

			return lev;
		}
		#endregion

		#region 이벤트 처리기
		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			// SelectedItem must be set here, since its Value is read directly; the rebind then
			// picks up the longer WHERE clause.
			int lev = SaveSqlCondition(rdobtnlstSearchType.SelectedItem.Value, txtSearch.Value);
			string sqlCond = GetSqlCondition();
			Rebind ();
		}

		/// <summary>
		/// Only sqlN is removed. sqlKeyN and sqlConditionN stay behind but are ignored because the
		/// loops stop at the level, and the next push overwrites them.
		/// </summary>
		private int RemoveLastSqlCondition()
		{
			int lev = GetSqlLevel();
			Session["sqlLev"] = lev - 1;
			Session.Remove("sql" + lev);

			return lev - 1;
		}

		private void btnPrevSearch_Click(object sender, System.EventArgs e)
		{
			int lev = RemoveLastSqlCondition();
			Rebind ();
		}
		#endregion

		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 디자이너에 의해 이 호출이 필요합니다.
			//

			this.InitializeComponent();
			base.OnInit(e);
		}

		/// <summary>
		/// 서버용 디자이너에서 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.ClubGrid.ItemDataBound += new DataGridItemEventHandler(this.ClubGrid_ItemDataBound);
			this.ClubGrid.PageIndexChanged += new DataGridPageChangedEventHandler(this.ClubGrid_PageIndexChanged);
			this.ClubGrid.PreRender += new System.EventHandler(this.ClubGrid_PreRender);
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			this.btnPrevSearch.Click += new System.EventHandler(this.btnPrevSearch_Click);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new EventHandler(this.Page_PreRender);
		}

		/// <summary>
		/// Rebinding with the new page index reapplies the stored search conditions.
		/// </summary>
		private void ClubGrid_PageIndexChanged(object source, DataGridPageChangedEventArgs e)
		{
			ClubGrid.CurrentPageIndex = e.NewPageIndex;			
			Rebind();
		}

		private void ClubGrid_ItemCreated(object sender, DataGridItemEventArgs e)
		{
		}

		private void ClubGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
		{
			if (e.Item.ItemType == ListItemType.Item
				|| e.Item.ItemType == ListItemType.AlternatingItem)
			{
				// Cell texts go into the script unquoted, as bare JavaScript literals, alongside
				// the row checkbox element; MakeClubContentParam reads them as slots 1 and 2.
				if (((System.Collections.ICollection)((DataGrid)sender).DataSource).Count > this.registerArrayCount)
				{
					string boardId = ((TableRow)e.Item).Cells[0].Text;
					string pageId = ((TableRow)e.Item).Cells[1].Text;
					Control ctrl = ((TableRow)e.Item).Cells[2].FindControl("RowCheckbox");
					Page.RegisterArrayDeclaration(
						"__ClubListCheckBoxArr", "new Array(document.getElementById(\"" + 
						ctrl.ClientID + @""")," + boardId + "," + pageId + ")");
					registerArrayCount++;
				}
			}
		}

		/// <summary>
		/// Runs after any rebind in the request, so the hidden field carries the page index that is
		/// actually shown.
		/// </summary>
		private void ClubGrid_PreRender(object sender, System.EventArgs e)
		{
			ClubParams.Value = "page=" + ClubGrid.CurrentPageIndex;
		}

	}
}
