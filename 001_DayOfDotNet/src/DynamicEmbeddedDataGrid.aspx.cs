namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Drawing;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
	
	public class DynamicEmbeddedDataGrid : System.Web.UI.Page
	{
		#region Controls ****************************************

		// INNER CASES
		// -----------	
		protected DataGrid BookDataGrid;
		// -----------	


		#endregion **********************************************

		#region Event Handlers **********************************

        private DataSet BookDataSet;

		private void Page_Load(object sender, EventArgs e)
		{
			string isbn;

			BooksData books = new BooksData();
			// if id has been defined, display all details
			if (HttpContext.Current.Request.QueryString["isbn"] != null)
			{
				// An isbn in the query string narrows the page to one book and its authors;
				// without it every book is listed.
				isbn = HttpContext.Current.Request.QueryString["isbn"];
				BookDataSet = books.GetBookInfo(isbn);
			}
			// otherwise, simply display all books
			else
				BookDataSet = books.GetAllBookInfoDataSet();

			// Both data paths name their tables "Books" and "Authors", which the handler below
			// depends on.
			BookDataGrid.DataSource = BookDataSet.Tables["Books"];
			BookDataGrid.DataBind();
		}

		#endregion **********************************************

		#region DataGrid Handlers *******************************

		/// <summary>
		/// Builds a headerless author list per book row, each name linking to a mailto address from
		/// the Email field.
		/// </summary>
		protected void BookDataGrid_OnItemDataBound(object sender, DataGridItemEventArgs e)
		{
			// if we're dealing with a data bound item...
			if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
			{
				// create the data grid
				DataGrid authorDataGrid = new DataGrid();
                

				authorDataGrid.ItemStyle.Font.Name = "Verdana";
				authorDataGrid.ItemStyle.Font.Size = FontUnit.XSmall;
				authorDataGrid.BorderWidth = Unit.Pixel(1);
                authorDataGrid.ShowHeader = false;
                
				authorDataGrid.AlternatingItemStyle.BackColor = Color.FromName("Tan");
				authorDataGrid.AutoGenerateColumns = false;
				HyperLinkColumn authorColumn = new HyperLinkColumn();
				authorColumn.DataNavigateUrlField = "Email";
				authorColumn.DataNavigateUrlFormatString = "mailto:{0}";
				authorColumn.DataTextField = "AuthorName";
				authorColumn.ItemStyle.Wrap = false;
				authorDataGrid.Columns.Add(authorColumn);

				// set the author data
				DataView authorDataView = BookDataSet.Tables["Authors"].DefaultView;
				// use rule of membership in order to define the link between a title and
				// its desired author
				authorDataView.RowFilter = "ISBN='" + e.Item.Cells[0].Text + "'";
				// Cell 0 of the outer row must hold the ISBN, and the author grid is placed in
				// cell 3.
				authorDataGrid.DataSource = authorDataView;
				authorDataGrid.DataBind();

				// add the data grid to the author cell control collection
				e.Item.Cells[3].Controls.Add(authorDataGrid);
			}
		}
		#endregion **********************************************
	}
}
