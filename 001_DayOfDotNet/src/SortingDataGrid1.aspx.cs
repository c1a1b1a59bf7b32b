namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
	
	public class SortingDataGrid1 : System.Web.UI.Page
	{
		#region Controls ****************************************

		// INNER CASES
		// -----------	
		protected DataGrid DataGrid1;
		// -----------	


		#endregion **********************************************

		#region Event Handlers **********************************

		private void Page_Load(object sender, EventArgs e)
		{
			// bind data to control only if the page has not been post back
            if (!Page.IsPostBack)
                BindData(null);
		}

		/// <summary>
		/// A null expression leaves the view in its stored order; the sort is not kept between
		/// postbacks.
		/// </summary>
		private void BindData(string _sortExpression)
		{
			BooksData books = new BooksData();
			DataView booksDataView = books.GetAllBooks();
			
			// if a criteria has been defined in the newly arrived parameter, use it
			if (_sortExpression != null)
				booksDataView.Sort = _sortExpression;

			DataGrid1.DataSource = booksDataView;
			DataGrid1.DataBind();

		}

		#endregion **********************************************
		#region Data Grid Event Handlers ************************

		protected void SortCommand_OnClick(object sender, DataGridSortCommandEventArgs e)
		{
			// Each click sorts ascending by default, since no direction or prior state is kept.
			BindData(e.SortExpression);
		}
		#endregion **********************************************
	}
}
