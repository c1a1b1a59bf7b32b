namespace PelvoRa.Clubs.Board
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using PelvoRa.Components;

	public class GetClubHTMLContent : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label lblContent;

		private void Page_Load(object sender, System.EventArgs e)
		{
			int PID = Convert.ToInt32(Request.Params["PID"]);
			string Table = Request.Params["Table"].ToString();

			BoardClubDB db = new BoardClubDB();
			using (SqlDataReader reader = db.GetContent(Table, PID))
			{
				reader.Read();

				lblContent.Text = ConvertToDBLink(reader.GetString(3), PID, Table);
			}
		}

		private string ConvertToDBLink(string content, int PID, string tableName)
		{
			System.Text.RegularExpressions.Regex replaceRegEx = new System.Text.RegularExpressions.Regex(@"\${2}(?<filename>[^\$]+)\${2}");
			System.Text.RegularExpressions.Match match = replaceRegEx.Match(content);

			if ( match.Success ) 
			{
				// 이미지 경로를 교체한다.
				// 내용에 "$$이름$$"이 있으면 해당 포스팅의 첨부파일을 나타낸다.

				content =
					replaceRegEx.Replace(
					content,
					"GetClubImage.ashx?PID=" + PID + "&Table=" + tableName + "&FileName=${filename}&bypass=true");
			}
			return content;
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
