/*
 * Portal module control that lists the five most recent posts of a configured board. On each load
 * it reads the module's setting and picks one of three item templates by the stored type. It gets
 * the board's info from cache or the database, then binds a table built by CtrateDataSource to the
 * DataList. Type 0 links each post to a popup through a registered script function; with the
 * open-at-start flag set, it opens the first post automatically once per browser, tracked by a
 * cookie. Other types link to the board's content page. The _openWindowAtStart field carries that
 * decision from Page_Load into CtrateDataSource, which clears it after first use.
 */
namespace PelvoRa.Home
{
	using System;
	using System.Data;
	using System.Drawing;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using MyWebLibs.Utilities;
	using PelvoRa.Components;

	/// <summary>
	///		FragBoard1에 대한 요약 설명입니다.
	/// </summary>
	public abstract class FragBoard1 : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.HyperLink hyplnkMore;
		protected System.Web.UI.WebControls.DataList datlstSkinBoard;
		protected System.Web.UI.WebControls.Label lblSubject;
		protected DesktopModuleTitle DesktopModuleTitle1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			BoardLactureDB bLDB = new BoardLactureDB();
			System.Data.SqlClient.SqlDataReader dataReader = bLDB.GetFragBoardSetting( ModuleId );

			if (dataReader.Read())
			{
				BoardLactureInfo boardLactureInfo = null;
				int bbsId = 0;
				// The type is used as an index into skins, so only values 0 to 2 map to a
				// template.
				int fragBoardType = (byte)dataReader["fragBoardType"];

				string[] skins = {
									"/Home/FragBoardTemplate1.ascx",
									"/Home/FragBoardTemplate2.ascx",
									"/Home/FragBoardTemplate3.ascx"
										};

				datlstSkinBoard.ItemTemplate = Page.LoadTemplate(skins[fragBoardType]);

				bbsId = (int)dataReader["bbsId"];
				// Board info is cached per board under a key such as "BoardLactureTableInfo7" for
				// board 7; on a miss it is fetched and stored with a lifetime argument of 30.
				boardLactureInfo = (BoardLactureInfo)GetObjectFromCache("BoardLactureTableInfo" + bbsId);
				if (boardLactureInfo == null)
				{
					boardLactureInfo = bLDB.GetBoardInfo(bbsId);
					SetObjectToCache("BoardLactureTableInfo" + bbsId, boardLactureInfo, 30);
				}

				lblSubject.Text = boardLactureInfo.BBSSubject;

				// Auto-open only applies to type 0, since only that type builds popup links.
				_openWindowAtStart = (fragBoardType == 0) && (bool)dataReader["openWindowAtStart"];
				if (_openWindowAtStart)
				{
					// The cookie is per module id: the first visit sets it and keeps the flag, and
					// later visits find it and clear the flag. No expiry is set, so the browser
					// keeps it only for the session.
					if (Request.Cookies["openWindowAtStart"+ModuleId] == null)
					{
						Response.Cookies["openWindowAtStart" + ModuleId].Value = "opened";
					}
					else
					{
						_openWindowAtStart = false;
					}
				}

				// The data source is built after the flag is final, because CtrateDataSource reads
				// and clears it.
				datlstSkinBoard.DataSource = CtrateDataSource(bbsId, fragBoardType, boardLactureInfo);
				
				DataBind();

				hyplnkMore.NavigateUrl = GetLink( boardLactureInfo.BBSPageNameList );
				
				// The fixed key means several instances of this module on one page emit the popup
				// function only once.
				if (!Page.IsClientScriptBlockRegistered("_openFragBoardChaildWin"))
					Page.RegisterClientScriptBlock("_openFragBoardChaildWin", _openFragBoardChaildWin);
			}
			else
			{
				// With no stored setting, a fixed red message is shown and nothing is bound to the
				// list.
				lblSubject.Text = "모듈에 대한 설정이 되지 않았습니다.";
				lblSubject.ForeColor = Color.Red;
				
				DataBind();
			}
			dataReader.Close();

			// Module Editing
			DesktopModuleTitle1.EditUrl = "/Home/Admin/EditFragBoard.aspx?mcKey=" + this.CacheKey;
		}

		/// <summary>
		/// Reads at most five recent rows from the board's table and shapes each into ID, indented
		/// subject, writer, date text, a new flag, a link and trimmed content for the item
		/// templates.
		/// </summary>
		private System.Collections.ICollection CtrateDataSource(int boardId, int fragBoardType, BoardLactureInfo blInfo)
		{
			DataTable dTable = new DataTable();
			dTable.Columns.Add(new DataColumn("ID", typeof(int)));
			dTable.Columns.Add(new DataColumn("Subject", typeof(string)));
			dTable.Columns.Add(new DataColumn("Writer", typeof(string)));
			dTable.Columns.Add(new DataColumn("RegDate", typeof(string)));
			dTable.Columns.Add(new DataColumn("IsNew", typeof(bool)));
			dTable.Columns.Add(new DataColumn("Link", typeof(string)));
			dTable.Columns.Add(new DataColumn("Content", typeof(string)));

			DataRow dRow;
			BoardLactureDB bLDB = new BoardLactureDB();
			System.Data.SqlClient.SqlDataReader dataReader = bLDB.GetSqlRecentSubject(blInfo.BBSTable, 5);

			while (dataReader.Read())
			{
				dRow = dTable.NewRow();
				dRow[0] = dataReader["ID"];

				string subject = dataReader["Subject"].ToString();
				int treeLen = (int)dataReader["TreeID"];

				// Replies are indented by TreeID; a TreeID of 2 prefixes six non-breaking spaces.
				for (int i = 0; i < treeLen; i++)
					subject = "&nbsp;&nbsp;&nbsp;" + subject;
				dRow[1] = subject;

				dRow[2] = dataReader["Writer"];
				
				DateTime rDate = Convert.ToDateTime(dataReader["RegDate"]);
				dRow[3] = rDate.ToString("yyyy-MM-dd");
				// A post counts as new when it was registered within the last 24 hours.
				dRow[4] = (rDate >= DateTime.Now.AddDays(-1));

				if (fragBoardType == 0)
				{
					string param = "&TableName=" + blInfo.BBSTable + "&id=" + dRow["ID"];
					string windowName = "fragChildWin" + ModuleId;
					// For module 12, table T and post 5, this gives
					// OpenFragBoardChailWin("&TableName=T&id=5", "fragChildWin12"); the per-module
					// window name makes every link from one module reuse the same popup.
					string js = "OpenFragBoardChailWin(\"" + param + "\", \"" + windowName + "\")";
					dRow[5] = "javascript:" + js;

					// Only the first row's script is registered as an onload call, and the flag is
					// then cleared so later rows add none.
					if (_openWindowAtStart)
					{
						CommonMethods.RegisterOnloadFunction(Page, js);
						_openWindowAtStart = false;
					}
				}
				else
				{
					// For other types, the link is the board's content page plus the table id,
					// page 0 and group0 set to GroupID:ID.
					dRow[5] = GetLink(blInfo.BBSPageNameContent) + "&TableId=" + boardId + "&page=0" +
							"&group0=" + dataReader["GroupID"] + ":" + dRow["ID"];
				}

				string content = dataReader["Content"].ToString();
				// Content with Format 1 is HTML-encoded before display; other formats are inserted
				// as stored.
				if ( (byte)dataReader["Format"] == 1 )
					content = Server.HtmlEncode( content );

				// Content over 250 characters is cut to its first 250 and given a trailing marker.
				if (content.Length > 250)
					content = content.Substring(0, 250) + " ...>";
				dRow[6] = "<font color=\"#666666\">" + content + "</font>";
				

				dTable.Rows.Add(dRow);
			}
			dataReader.Close();

			DataView dataView = new DataView(dTable);
			return dataView;
		}
		
		private bool _openWindowAtStart = false;
		/// <summary>
		/// Opens FragBoardChaild.aspx with the given parameters appended after bypass=true, in a
		/// 400 by 450 window with the given name.
		/// </summary>
		private string _openFragBoardChaildWin = @"
<script language=""javascript"">
<!--
function OpenFragBoardChailWin(parm, windowName)
{
	var uri = ""/Home/FragBoardChaild.aspx?bypass=true"" + parm;
	var childWin = window.open(uri, windowName, 
		""height=450,width=400,toolbar=no,menubar=no,location=no,status=no,resizable=yes"");

	childWin.opener = window;
	childWin.focus();
}
//-->
</script>
		";

		override protected void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}
		
		// <summary>
		//		디자이너 지원에 필요한 메서드입니다.
		//		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
	}
}
