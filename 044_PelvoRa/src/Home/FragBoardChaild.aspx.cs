/*
 * Popup page that shows one post's subject and content, and is the target of the script registered
 * by FragBoard1. The table name from the query is passed to GetContent only after it matches a
 * configured board's table; an empty or unknown name leaves the page blank. Posts with format 0
 * are HTML-encoded with newlines turned into line breaks. Other formats are shown in an iframe
 * pointing at a separate page that returns the post's HTML content.
 */
namespace PelvoRa.Home
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using MyWebLibs.Utilities;
	using PelvoRa.Components;

	/// <summary>
	///		FragBoardChaild에 대한 요약 설명입니다.
	/// </summary>
	public class FragBoardChaild : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlTableCell tdContent;
		protected System.Web.UI.HtmlControls.HtmlTableCell tdSubject;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			string tableName = Request.QueryString["TableName"];
			// A missing or unreadable id falls back to -1.
			int id = CommonMethods.RequestInt( Request.QueryString["id"], -1 );
			if (!IsBoardTable(tableName))
				return;
			BoardLactureDB bLDB = new BoardLactureDB();
			System.Data.SqlClient.SqlDataReader dataReader = bLDB.GetContent(tableName, id);

			if (dataReader.Read())
			{
				tdSubject.InnerHtml = Server.HtmlEncode( dataReader["subject"].ToString() );
				// Column 6 is read as the format byte; 0 is handled as plain text.
				if (dataReader.GetByte(6) == 0)
					tdContent.InnerHtml = Server.HtmlEncode( dataReader["content"].ToString() ).Replace("\n", "<br>");
				else
				{
					// The table name is URL-encoded because it is placed inside a query string.
					string url = "/NewStudy/Lacture/GetLactureHTMLContent.aspx?ID=" + id + "&Table=" + HttpUtility.UrlEncode(tableName) + "&bypass=true";
					LiteralControl lcontrol = new LiteralControl("<iframe src=\"" + url + "\" frameborder=0 scrolling=auto width=100% height=100% topmargin=0 leftmargin=10 marginheight=0 marginwidth=0 name=\"Content\" allowtransparency=\"true\"></iframe>");
					// The cell's existing children are cleared so the iframe is its only content.
					tdContent.Controls.Clear();
					tdContent.Controls.Add(lcontrol);
				}
			}
			dataReader.Close();
		}

		/// <summary>
		/// Walks all boards, loads each one's info by BBSID and compares its table name by exact
		/// string equality. It returns on the first match, and the finally block closes the reader
		/// on that early return too.
		/// </summary>
		private bool IsBoardTable(string tableName)
		{
			if (tableName == null || tableName.Length == 0)
				return false;

			BoardLactureDB bl = new BoardLactureDB();
			System.Data.SqlClient.SqlDataReader dataReader = bl.GetBoardAllInfo();
			try
			{
				while (dataReader.Read())
				{
					BoardLactureInfo info = bl.GetBoardInfo(Convert.ToInt32(dataReader["BBSID"]));
					if (info != null && info.BBSTable == tableName)
						return true;
				}
			}
			finally
			{
				dataReader.Close();
			}
			return false;
		}

		#region Web Form 디자이너에서 생성한 코드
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
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
