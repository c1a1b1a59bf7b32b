/*
 * Page that lists books in a grid and lets one row at a time be edited and saved. The edit, cancel
 * and update handlers set EditItemIndex and rebind. The edit handler also loads the publisher list
 * into a field, which the page markup reads through GetPublisherList and GetSelectedPublisher
 * while that rebind builds the edit row.
 */
namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.HtmlControls;
	using System.Web.UI.WebControls;
	
	public class EditableDataGrid : System.Web.UI.Page
	{
		#region Controls ****************************************

		// INNER CASES
		// -----------	
		protected DataGrid BookDataGrid;
		// -----------	

		// CODE BEHIND
		// -----------	
		private DataView _publisherList;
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
		/// Queries the database on every call, so each rebind shows the latest saved values.
		/// </summary>
		private void BindData()
		{
			BooksData books = new BooksData();
			BookDataGrid.DataSource = books.GetAllBooks();
			BookDataGrid.DataBind();
		}

		#endregion **********************************************

		#region Data Grid Event Handlers ************************

		/// <summary>
		/// Publishers must be loaded before BindData, because the edit row's controls are created
		/// during that bind. The field is not kept across requests.
		/// </summary>
		protected void DataGrid_OnEditCommand(object sender, DataGridCommandEventArgs e)
		{
			BooksData books = new BooksData();

			// create the publisher
			_publisherList = books.GetPublishers();

			// set the edit index of the current target
			((DataGrid)sender).EditItemIndex = e.Item.ItemIndex;
			
			// re bind the grid
			BindData();
		}  

		protected void DataGrid_OnCancelCommand(object sender, DataGridCommandEventArgs e)
		{
			// reset the datagrid
			((DataGrid)sender).EditItemIndex = -1;

			// re bind the grid
			BindData();
		}  

		/// <summary>
		/// Reads the edited row. The title comes from the first control of the third cell, and the
		/// other values are found by ID in the fourth cell. It then saves the row and leaves edit
		/// mode.
		/// </summary>
		protected void DataGrid_OnUpdateCommand(object sender, DataGridCommandEventArgs e)
		{
			// retrieve cell data
			string isbn = e.Item.Cells[1].Text;
			TextBox title = (TextBox)e.Item.Cells[2].Controls[0];
			DropDownList publisher = (DropDownList)e.Item.Cells[3].FindControl("Publishers");
			Calendar releaseDate = (Calendar)e.Item.Cells[3].FindControl("ReleaseDate");
			TextBox price = (TextBox)e.Item.Cells[3].FindControl("Price");
			TextBox description = (TextBox)e.Item.Cells[3].FindControl("Description");
			TextBox amazonLink = (TextBox)e.Item.Cells[3].FindControl("AmazonLink");
			
			// update DotNetBooks database
			BooksData books = new BooksData();
			// The selected item's Value is sent as the publisher, and the price text is parsed to
			// Decimal inside UpdateBook.
			books.UpdateBook(isbn, title.Text.Trim(), publisher.SelectedItem.Value, releaseDate.SelectedDate, 
				price.Text.Trim(), description.Text.Trim(), amazonLink.Text.Trim());

			// reset the datagrid
			((DataGrid)sender).EditItemIndex = -1;

			// re bind the grid
			BindData();
		}		

		protected DataView GetPublisherList()
		{
			return _publisherList;
		}

		/// <summary>
		/// Linear search for the index of the publisher whose Name equals the argument. It returns
		/// 0, the first entry, when none matches. Example: with names A, B, C and argument B it
		/// returns 1.
		/// </summary>
		protected int GetSelectedPublisher(String _publisher)
		{
			for (int i = 0; i < _publisherList.Count; i++)
				if (_publisherList[i]["Name"].ToString() == _publisher)
					return i;

			return 0;
		}
		#endregion **********************************************
	}
}
