namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
	
	public class SortingDataGrid2 : System.Web.UI.Page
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
                BindData();
		}

		/// <summary>
		/// The sort survives postbacks only through ViewState, so it is reapplied on each bind.
		/// </summary>
		private void BindData()
		{
			BooksData books = new BooksData();
			DataView booksDataView = books.GetAllBooks();

			// get sort expression from viewstate object
			if (ViewState["SortExpression"] != null)
				booksDataView.Sort = ViewState["SortExpression"].ToString();

			DataGrid1.DataSource = booksDataView;
			DataGrid1.DataBind();
		}


		#endregion **********************************************
		#region Data Grid Event Handlers ************************

		protected void SortCommand_OnClick(object sender, DataGridSortCommandEventArgs e)
		{
			GetSortExpression(e.SortExpression);
			BindData();
		}

		/// <summary>
		/// Same toggle as the paging page: a repeated column flips direction, e.g. "Price ASC"
		/// becomes "Price DESC"; any other column starts at ASC.
		/// </summary>
		private void GetSortExpression(string _sortExpression)
		{
			// none has been set; set it in ascending order
			if (ViewState["SortExpression"] == null)
				ViewState["SortExpression"] = _sortExpression + " ASC";
				// currently the column is sorted in ascending order
			else if (ViewState["SortExpression"].ToString().StartsWith(_sortExpression))
			{
				if (ViewState["SortExpression"].ToString().EndsWith("ASC"))
					ViewState["SortExpression"] = _sortExpression + " DESC";
				else
					ViewState["SortExpression"] = _sortExpression + " ASC";
			}
			else
				ViewState["SortExpression"] = _sortExpression + " ASC";

		}

		#endregion **********************************************	
	}
}
