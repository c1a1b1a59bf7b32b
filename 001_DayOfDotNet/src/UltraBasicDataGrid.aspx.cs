/*
 * Minimal page that binds the full book list to a grid on every request, with no postback check,
 * sorting or paging.
 */
namespace DayOfDotNet
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
	
	public class UltraBasicDataGrid : System.Web.UI.Page
	{
		#region Controls ****************************************

		// INNER CASES
		// -----------	
		protected DataGrid BookDataGrid;
		// -----------


		#endregion **********************************************

		#region Event Handlers **********************************

		private void Page_Load(object sender, EventArgs e)
		{
			// BooksData keeps no fields, so a fresh instance on each load is enough.
			BooksData books = new BooksData();
			BookDataGrid.DataSource = books.GetAllBooks();
			BookDataGrid.DataBind();
		}
		#endregion **********************************************	
	}
}
