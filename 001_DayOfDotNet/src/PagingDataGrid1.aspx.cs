namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
	
	public class PagingDataGrid1 : System.Web.UI.Page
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
		/// Reapplies the sort kept in ViewState so paging keeps the chosen order.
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


		protected void SortCommand_OnClick(object sender, DataGridSortCommandEventArgs e)
		{
			GetSortExpression(e.SortExpression);
			BindData();
		}

		/// <summary>
		/// Toggles ASC and DESC when the same column is clicked again, and starts at ASC for a new
		/// column. Example: "Title ASC" becomes "Title DESC". The prefix test also matches a column
		/// whose name begins with another's.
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

		#region Web Form Designer generated code ****************
		
		/// <summary>
		/// InitializeComponent - Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion **********************************************
		
		#region Data Grid Event Handlers ************************
		
		/// <summary>
		/// The new page index must be set before rebinding, or the grid redraws the old page.
		/// </summary>
		protected void DataGrid_PageIndexChanged(object sender, DataGridPageChangedEventArgs e)
		{
			// set new data grid page index
			((DataGrid)sender).CurrentPageIndex = e.NewPageIndex;

			// re bind the grid
			BindData();
		}  

		#endregion **********************************************
	}
}
