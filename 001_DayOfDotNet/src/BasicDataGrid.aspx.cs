/*
 * Page that lists every book in a grid. It reloads and rebinds on each request, including
 * postbacks, because Page_Load has no IsPostBack check.
 */
namespace DayOfDotNet
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
	
	public class BasicDataGrid : System.Web.UI.Page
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
			BooksData books = new BooksData();
			// The source is the DefaultView of a freshly filled Books table. DataBind must follow
			// the assignment, or the grid creates no items.
			BookDataGrid.DataSource = books.GetAllBooks();
			BookDataGrid.DataBind();
		}
		#endregion **********************************************

	}
}
