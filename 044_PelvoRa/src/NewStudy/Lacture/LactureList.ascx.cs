/*
 * Shows one page of a board's posts in a grid. It runs a stack of saved text searches and lets the
 * user check posts to open together. Page_Load reads the board's table id from module settings and
 * loads that board's info from cache or database. It binds the grid on the first request and
 * builds the header and write button on every request. Searches push a LIKE fragment onto
 * per-module Session entries, and "previous search" pops the last one. CreateDataSource joins all
 * saved fragments into one where clause. Each bound row registers its checkbox, id and group id
 * into a client array, which the registered script turns into a navigation URL.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text;
using MyWebLibs.Utilities;
using PelvoRa.Components;
using MyWebLibs.Components;

namespace PelvoRa.NewStudy.Lacture
{
	/// <summary>
	///		LactureList에 대한 요약 설명입니다.
	/// </summary>
	public abstract class LactureList : PortalModuleControlEx
	{
		protected MyWebLibs.ServerControls.PagerSkinGrid LactureGrid;
		/// <summary>
		/// Hidden field that LactureGrid_PreRender fills with "page=N"; the client script appends
		/// its value to the content URL it builds.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden LactureParams;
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

		/// <summary>
		/// Board settings for the current table, set at the start of Page_Load; every later member
		/// reads it, so Page_Load must run first.
		/// </summary>
		private PelvoRa.Components.BoardLactureInfo _blInfo;
		#region Script Makers

		/// <summary>
		/// string.Format template: {0} is the content page link with TableId, {1} is the expression
		/// that finds LactureParams, and script braces are doubled to survive formatting. The
		/// script walks __LactureListCheckBoxArr, whose entries are [checkbox, id, groupId]. It
		/// collects checked rows into "groupN=groupId:id,id" parts, starting a new part whenever
		/// the group id changes. For example, checked rows 5 and 6 in group 3 and row 9 in group 4
		/// give "group0=3:5,6&amp;group1=4:9&amp;".
		/// </summary>
		private string makeLactureContentParamScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
		<!--
		function MakeLactureContentParam()
		{{
			var groupId = null;
			var id = """";
			var groupNum = 0;
			var GroupArr = new Array();
			var param = """";
			var added = false;
	
			for (var i=0;i<__LactureListCheckBoxArr.length;i++)
			{{
				if (__LactureListCheckBoxArr[i][0].checked)
				{{
					if (groupId == null)
					{{
						id = __LactureListCheckBoxArr[i][1];
						groupId = __LactureListCheckBoxArr[i][2];
					}}
					else if (groupId != __LactureListCheckBoxArr[i][2])
					{{
						GroupArr[groupNum] = ""group"" + groupNum + ""="" + groupId + "":"" + id;
						groupNum++;
						id = __LactureListCheckBoxArr[i][1];
						groupId = __LactureListCheckBoxArr[i][2];
					}}
					else
					{{
						id += "","" + __LactureListCheckBoxArr[i][1];
					}}
					added = true;
				}}
			}}
	
				if (added)
					GroupArr[groupNum] = ""group"" + groupNum + ""="" + groupId + "":"" + id;
	
				for (var i=0;i<GroupArr.length;i++)
				{{
					param += GroupArr[i] + ""&"";
				}}
				var uri = ""{0}&"" + {1}.value + ""&"" + param;
				window.location.href = uri;
			}}

		//-->
		</SCRIPT>
		";

		private string dreamWeaverScript = @"
<script language=""JavaScript"" src=""{0}/Include/DreamweaverScript.js"">
</script>
		";

		/// <summary>
		/// Moves the dSqlCondition layer to 30 pixels above the pointer and centres it for a
		/// 700-pixel width, then shows it; it calls the MM_ helpers loaded by dreamWeaverScript.
		/// </summary>
		private string lactureSqlConditionViewScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
		<!--
		function _BelvoTro_LactureShowSqlConditionViewScript()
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
		#region Pageload, Binding

		private void Page_Load(object sender, System.EventArgs e)
		{
			int tableId = -1;
			try
			{
				// A missing or non-numeric TableID setting lands in the catch, which shows the
				// setup message, hides the grid and stops loading.
				tableId = Convert.ToInt32(Settings["TableID"].ToString());
			}
			catch
			{
				this.Controls.Add(new LiteralControl("이 모듈에 관한 셋업이 완료되지 않았습니다"));
				LactureGrid.Visible = false;
				if (IsEditable)
				{
					hyplnkEdit.Text = "모듈수정";
					hyplnkEdit.NavigateUrl = "/NewStudy/Lacture/EditModules/LactureListEdit.aspx?moduleId=" + ModuleId;
				}
				return;
			}

			// The cache key includes the table id, so each board keeps its own cached info.
			_blInfo = (PelvoRa.Components.BoardLactureInfo)GetObjectFromCache("BoardLactureTableInfo" + tableId);
			if (_blInfo == null)
			{
				BoardLactureDB db = new BoardLactureDB();
				_blInfo = db.GetBoardInfo(tableId);
				SetObjectToCache("BoardLactureTableInfo" + tableId, _blInfo, 30);
			}

			if (!IsPostBack)
			{
				// firstAcc=true empties this module's search stack; the loop stops when
				// RemoveLastSqlCondition reports level 0.
				if (CommonMethods.RequestStr(Request.Params["firstAcc"],"false") == "true")
				{
					while (RemoveLastSqlCondition() > 0);
				}

				// Page index is zero-based and defaults to 0.
				int page = CommonMethods.RequestInt(Request.Params["page"], 0);
				BindData(page);
			
				if (IsEditable)
				{
					hyplnkEdit.Text = "모듈수정";
					hyplnkEdit.NavigateUrl = "/NewStudy/Lacture/EditModules/LactureListEdit.aspx?moduleId=" + ModuleId;
				}
				
				//디폴트로 가운데 정렬시키기...
				
				pnlHeader.Style["text-align"] = "center";

			}

			// Display type 0 writes the subject as bold text, 1 an image, and 2 the stored HTML
			// as-is; any other value adds nothing to the header.
			switch (_blInfo.BBSDisplayType)
			{
				case 0:
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSSubject));
					pnlHeader.Style["font-size"] = "16px";
					pnlHeader.Style["font-weight"] = "bold";
					break;
				case 1:
					pnlHeader.Controls.Add(new LiteralControl("<img src='" + _blInfo.BBSImage + "' />"));
					break;
				case 2:
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSHtml));
					break;
			}
			
			//글쓰기 버튼
			if (PortalSecurity.IsInRoles(_blInfo.BBSRoles))
				btnWriteNew.Attributes["onclick"] = "window.location.href='" + GetLink(_blInfo.BBSPageNameWrite) + 
					"&TableId=" + tableId + "'";
			else if (_blInfo.BBSType == 0)
				btnWriteNew.Attributes["onclick"] = "window.location.href='" + GetLink(_blInfo.BBSPageNameWrite) + 
					"&TableId=" + tableId + "'";
			else
				btnWriteNew.Visible = false;

			//엔터키로 검색 가능
			txtSearch.Attributes["onkeypress"] = @"if (event.keyCode==13 && Page_ClientValidate()) {" +
				this.Page.GetPostBackEventReference(btnSearch, "") + ";return false;}";


			//script register
			makeLactureContentParamScript = 
				string.Format(makeLactureContentParamScript, GetLink(_blInfo.BBSPageNameContent) + 
				"&TableId=" + tableId, "document.getElementById(\"" + LactureParams.ClientID + "\")");
			// Registration happens on every request, so the script is present after postbacks too.
			this.Page.RegisterClientScriptBlock("makeLactureContentParamScript", makeLactureContentParamScript);

			string path = Request.ApplicationPath;
			// Drops a trailing slash so the script path has no double slash: "/" becomes "" and
			// gives "/Include/DreamweaverScript.js".
			if (path[path.Length -1] == '/')
				path = path.Substring(0, path.Length - 1);
			dreamWeaverScript = String.Format(dreamWeaverScript, path);
			this.Page.RegisterClientScriptBlock("dreamWeaverScript", dreamWeaverScript);
			this.Page.RegisterClientScriptBlock("lactureSqlConditionViewScript", lactureSqlConditionViewScript);

			//조회수 증가를 위한 변수설정.(글의 상세페이지로 처음 들어올때 페이지 조회수 증가(디비에)하기 위한 flag)
			Session["LactureForVistedIncrease"] = Request.RawUrl;
			
		}
		public void BindData(int page)
		{
			LactureGrid.DataSource = CreateDataSource(page);
			this.DataBind();
		}

		/// <summary>
		/// 데이터 베이스로 부터 글 list를 구한 뒤 DataView로 반환한다.
		/// page : 현재 페이지(0부터 시작한다.)
		/// </summary>
		/// <returns></returns>
		private ICollection CreateDataSource(int page)
		{
			DataTable dt = new DataTable();
			dt.Columns.Add(new DataColumn("ID", typeof(int)));
			dt.Columns.Add(new DataColumn("No", typeof(int)));
			dt.Columns.Add(new DataColumn("Subject", typeof(string)));
			dt.Columns.Add(new DataColumn("Writer", typeof(string)));
			dt.Columns.Add(new DataColumn("Viewed", typeof(int)));
			dt.Columns.Add(new DataColumn("RegDate", typeof(string)));
			dt.Columns.Add(new DataColumn("Space", typeof(string)));
			dt.Columns.Add(new DataColumn("IsNew", typeof(bool)));
			dt.Columns.Add(new DataColumn("GroupID", typeof(int)));
			dt.Columns.Add(new DataColumn("FileCount", typeof(bool)));

			DataRow dr;
			int totalRecord, totalPage;

			BoardLactureDB db = new BoardLactureDB();
			SqlDataReader reader;

			// The grid's PageSize drives the database paging, and the database takes a one-based
			// page, hence page + 1.
			int recordPerPage = LactureGrid.PageSize;
			string condition = GetSqlCondition();

			if (condition == "")
				reader = db.GetList(_blInfo.BBSTable, page + 1, recordPerPage, out totalRecord, out totalPage);
			else
				reader = db.GetListWithWhere(_blInfo.BBSTable, page + 1, recordPerPage, condition, out totalRecord, out totalPage);

			// The grid uses custom paging: VirtualItemCount tells the pager the full record count,
			// while the reader returns only one page.
			LactureGrid.CurrentPageIndex = page;
			LactureGrid.VirtualItemCount = totalRecord;

			// Row numbers count down from the total. With 45 records, page size 10 and page index
			// 2, the first row is numbered 25, then 24, and so on.
			int itemCount = totalRecord - (recordPerPage * LactureGrid.CurrentPageIndex);
			while(reader.Read())
			{
				dr = dt.NewRow();
				// Reader columns by index: 0 id, 1 subject, 2 writer, 3 view count, 4 date, 5
				// email, 6 indent depth, 7 group id, 8 file count.
				dr[0] = reader.GetInt64(0);
				dr[1] = itemCount--;
				dr[2] = reader.GetString(1);
				dr[3] = HttpUtility.HtmlEncode(reader.GetString(2));
				dr[4] = reader.GetInt32(3);
				dr[5] = reader.GetDateTime(4).ToString("yyyy년 MM월 dd일");
				DateTime toDay = reader.GetDateTime(4);
				// A post is flagged new when its date falls within the last 24 hours.
				dr[7] = (toDay >= DateTime.Now.AddDays(-1));
				dr[8] = reader.GetInt32(7);
				dr[9] = (reader.GetByte(8) > 0);

				//writer편집
				string email = reader.GetString(5);
				// The writer name, already HTML-encoded, becomes a mailto link only when an email
				// is present.
				if (email != null && email != string.Empty)
					dr[3] = "<a href=\"mailto:" + HttpUtility.HtmlEncode(email) + "\">" + dr[3] + "</a>";

				//게시물의 들여쓰기를 표시하는 부분.. 답변의 들여쓰기는 Write에서 지정하니 주의요망...
				string str = "";
				// Each indent level adds three non-breaking spaces to the Space column.
				for(int i = 0; i < reader.GetInt32(6); i++)
					str += "&nbsp;&nbsp;&nbsp;";

				dr[6] = str;

				dt.Rows.Add(dr);
			}
			// The reader is closed before returning; the DataView holds all the rows read.
			reader.Close();
			DataView dv = new DataView(dt);
			
			return dv;
		}
		#endregion


		#region Utility Methods
		/// <summary>
		/// Builds a content link for one row from cell 0 (id) and cell 1 (group id). It uses the
		/// same group0=groupId:id form as the checkbox script and adds the current page.
		/// </summary>
		protected string GetTarget(TableCellCollection tCells)
		{
			string id = tCells[0].Text;
			string groupId = tCells[1].Text;

			string link = GetLink(_blInfo.BBSPageNameContent);
			link += "&TableId=" + _blInfo.BBSID;
			link += "&page=" + LactureGrid.CurrentPageIndex;
			link += "&group0=" + groupId + ":" + id;

			return link;
		}
		#endregion
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			// InitializeComponent runs before base.OnInit so the Load and PreRender handlers are
			// attached before those events fire.
			base.OnInit(e);
		}
		
		/// <summary>
		///		디자이너 지원에 필요한 메서드입니다. 
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.LactureGrid.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.LactureGrid_PageIndexChanged);
			this.LactureGrid.ItemDataBound +=new DataGridItemEventHandler(LactureGrid_ItemDataBound);
			this.LactureGrid.PreRender += new System.EventHandler(this.LactureGrid_PreRender);
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			this.btnPrevSearch.Click += new System.EventHandler(this.btnPrevSearch_Click);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Page_PreRender);
			
		}
		#endregion
		#region event handler

		private void LactureGrid_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			LactureGrid.CurrentPageIndex = e.NewPageIndex;
			BindData(e.NewPageIndex);
		}

		/// <summary>
		/// Counts the array entries registered in this request.
		/// </summary>
		int registerArrayCount = 0;
		private void LactureGrid_ItemDataBound(object sender, DataGridItemEventArgs e)
		{
			if (e.Item.ItemType == ListItemType.AlternatingItem || 
				e.Item.ItemType == ListItemType.Item)
			{
				// Caps registrations at the data source's row count, so a second bind in the same
				// request does not push more entries.
				if (((ICollection)((DataGrid)sender).DataSource).Count > registerArrayCount)
				{
					string id = e.Item.Cells[0].Text;
					string groupId = e.Item.Cells[1].Text;

					Control ctrl = e.Item.Cells[2].FindControl("RowCheckbox");
					// Each entry is [checkbox element, id, groupId], matching the indexes the
					// MakeLactureContentParam script reads.
					this.Page.RegisterArrayDeclaration("__LactureListCheckBoxArr", 
						"new Array(document.getElementById(\"" + 
						ctrl.ClientID + 
						"\")," +
						id + "," +
						groupId + ")");
					registerArrayCount++;
				}
			}
		}

		private void LactureGrid_PreRender(object sender, System.EventArgs e)
		{
			LactureParams.Value = "page=" + LactureGrid.CurrentPageIndex;
		}

		private void btnPrevSearch_Click(object sender, System.EventArgs e)
		{
			RemoveLastSqlCondition();
			BindData(0);
		}

		private void Page_PreRender(object sender, EventArgs e)
		{
			// The previous-search button appears only when at least one search is stacked;
			// hovering over it shows the readable conditions in the dSqlCondition layer.
			btnPrevSearch.Visible = GetSqlLevel() > 0 ? true : false;
			btnPrevSearch.Attributes["onMouseOver"] = "_BelvoTro_LactureShowSqlConditionViewScript();";
			btnPrevSearch.Attributes["onMouseOut"] = "MM_showHideLayers('dSqlCondition','','hide');";
			lblSqlConditions.Text = GetUserReaderbleSqlCondition();
		}
		#endregion

		#region SqlCondition Methods

		/// <summary>
		/// Search state lives in Session under keys ending in the module id, so each list module
		/// keeps its own stack. A missing level key throws on ToString, and the catch stores "" so
		/// the level reads as 0.
		/// </summary>
		private int GetSqlLevel()
		{
			string sid = ModuleId.ToString();

			string level;
			try
			{
				level = Session["sqlLev_" + sid].ToString();
			}
			catch
			{
				level = "";
				Session["sqlLev_" + sid] = "";
			}

			if (level == "")
				return 0;
			
			return Convert.ToInt32(level);
		}

		/// <summary>
		/// Joins fragments sql1 through sqlN with " and ". Two levels give " where &lt;f1&gt; and
		/// &lt;f2&gt; ", which goes to GetListWithWhere.
		/// </summary>
		private string GetSqlCondition()
		{
			string cond = "";
			int level = GetSqlLevel();
			if (level == 0)
				return "";

			string sid = ModuleId.ToString();

			for(int i=1; i<= level;i++)
			{
				if (cond == "")
					cond += Session["sql" + i + "_" + sid].ToString();
				else
					cond += " and " + Session["sql" + i + "_" + sid].ToString();
			}
			
			return " where " + cond + " ";
		}

		/// <summary>
		/// Produces "key1=text1, key2=text2" from the stored keys and raw search texts for display.
		/// </summary>
		private string GetUserReaderbleSqlCondition()
		{
			string ret = "";
			int level = GetSqlLevel();
			if (level == 0)
				return "";

			string sid = ModuleId.ToString();

			for(int i=1; i<= level;i++)
			{
				if (ret == "")
					ret += Session["sqlKey" + i + "_" + sid].ToString();
				else
					ret += ", " + Session["sqlKey" + i + "_" + sid].ToString();
				
				ret += "=" + Session["sqlCondition" + i + "_" + sid].ToString();
			}

			return ret;
		}

		/// <summary>
		/// Pushes a search as a new level and stores the key, the raw text and the SQL fragment.
		/// Single quotes in the text are doubled, so O'Neil becomes &lt;key&gt; Like '%O''Neil%'.
		/// </summary>
		private int SaveSqlCondition(string key, string condition)
		{
			int level = GetSqlLevel();
			string sid = ModuleId.ToString();
			level++;

			Session["sqlLev_" + sid] = level;
			Session["sqlKey" + level + "_" + sid] = key;
			Session["sqlCondition" + level + "_" + sid] = condition;
			string safeCondition = condition == null ? "" : condition.Replace("'", "''");
			Session["sql" + level + "_" + sid] = key + " Like '%" + safeCondition + "%'";

			return level;
		}

		/// <summary>
		/// Pops a level and returns the new level, or returns 0 without change when the stack is
		/// empty. Only the sql entry is removed: the key and text entries of that level stay but
		/// sit above the level, and the next save overwrites them.
		/// </summary>
		private int RemoveLastSqlCondition()
		{
			int level = GetSqlLevel();
			if (level == 0)
				return level;

			string sid = ModuleId.ToString();

			Session["sqlLev_" + sid] = level - 1;
			Session.Remove("sql" + level + "_" + sid);
			return level - 1;
		}
		#endregion

		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			// Each search stacks on the earlier ones, so results narrow, and the grid returns to
			// the first page.
			int level = SaveSqlCondition(this.rdobtnlstSearchType.SelectedItem.Value, 
				this.txtSearch.Value);

			BindData(0);
		}
	}
}
