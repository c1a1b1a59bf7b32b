/*
 * Builds Table1 row by row from the id, item and price columns of tbDataPresentation1 and ends it
 * with a row holding the sum of all prices. Page_Load takes a reader from GetData, writes one
 * TableRow per record with three bordered cells, and closes the reader after the loop. The rows
 * are built on every request, as no postback check is made.
 */
namespace Chapter19.Ex06
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;
	using System.ComponentModel;
	using System.Drawing;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		Chap19_Ex06에 대한 요약 설명입니다.
	/// </summary>
	public class Chap19_Ex06 : System.Web.UI.Page 
	{
		protected System.Web.UI.WebControls.Table Table1;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			long totalPrice = 0;
			int rowIndex = 0;

			TableRow newRow;
			TableCell newCell;

			SqlDataReader dr = GetData();
			while(dr.Read()) 
			{
				newRow = new TableRow();
				// rowIndex is tested before it grows, so records 1, 3 and 5 (rowIndex 0, 2 and 4)
				// get the Cornsilk background and the others keep the default.
				if( rowIndex++ % 2 == 0 )
					newRow.BackColor = Color.Cornsilk;

				// ID 열
				string id = dr["id"].ToString();
				newCell = new TableCell();
				newCell.Text = id;
				newCell.BorderWidth = 1;
				newRow.Cells.Add(newCell);

				// 항목 열
				string item = dr["item"].ToString();
				newCell = new TableCell();
				HyperLink link = new HyperLink();
				// Each item links to LinkPage.aspx with its id in the query string; id 7 gives
				// LinkPage.aspx?id=7.
				link.NavigateUrl = "LinkPage.aspx?id=" + id;
				link.Text = item;
				newCell.BorderWidth = 1;
				newCell.Controls.Add(link);
				newRow.Cells.Add(newCell);

				// 가격 열
				long price = Convert.ToInt64(dr["price"]);
				// The sum is kept in a long, the same type each price is converted to.
				totalPrice += price;
				newCell = new TableCell();
				// The "c" format uses the current culture's currency symbol and separators; the
				// total row uses the same format.
				newCell.Text = price.ToString("c");
				newCell.HorizontalAlign = HorizontalAlign.Right;
				newCell.BorderWidth = 1;
				newRow.Cells.Add(newCell);

				Table1.Rows.Add(newRow);
			}
			dr.Close();

			// 마지막 행에 합계를 표시하도록 한다.
			newRow = new TableRow();
			newRow.BackColor = Color.Azure;
			newCell = new TableCell();	
			newCell.HorizontalAlign = HorizontalAlign.Center;
			// ColumnSpan 3 stretches the single total cell across the id, item and price columns;
			// with no records the table holds only this row, showing a total of zero.
			newCell.ColumnSpan = 3;
			newCell.Text = "합계 : " + totalPrice.ToString("c");
			newRow.Cells.Add(newCell);

			Table1.Rows.Add(newRow);

		}

		private SqlDataReader GetData()
		{
			string connectionString = ConfigurationSettings.AppSettings["SqlConnectionString"];

			string commandText = "select id, item, price from tbDataPresentation1";

			SqlConnection myConnection = new SqlConnection(connectionString);
			SqlCommand myCommand = new SqlCommand(commandText, myConnection);
			myConnection.Open();
			SqlDataReader returnValue = null;
			returnValue = myCommand.ExecuteReader(CommandBehavior.CloseConnection);

			return returnValue;
		}
		
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form Designer에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		디자이너 지원에 필요한 메소드입니다.
		///		이 메소드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}
}
