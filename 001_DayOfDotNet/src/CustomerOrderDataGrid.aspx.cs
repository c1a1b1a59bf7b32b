/*
 * Page showing each customer with that customer's orders nested inside its row. Page_Load fills
 * the page-level DataSet with both tables in one batch and binds the customers. As each customer
 * row is bound, the item-data-bound handler builds a child grid, filters the shared Orders view by
 * the customer ID in the row's first cell, and adds the grid to the fourth cell. The handler
 * relies on Page_Load having filled the DataSet, which holds because binding happens at the end of
 * Page_Load.
 */
namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Configuration;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
using System.Drawing;

	public class CustomerOrderDataGrid : System.Web.UI.Page
	{
		#region Controls ****************************************

		// INNER CASES
		// -----------	
		protected DataGrid CustomerDataGrid;
		// -----------	


		#endregion **********************************************

		#region Event Handlers **********************************

        DataSet ds = new DataSet();

		private void Page_Load(object sender, EventArgs e)
		{
			// Two statements in one batch return two result sets, which Fill loads as separate
			// tables in statement order.
			string selectCmd = "SELECT * FROM Customers; SELECT * FROM Orders";

			string connString = ConfigurationSettings.AppSettings["NWDConString"];

            SqlDataAdapter dataAdapter = new SqlDataAdapter(selectCmd, connString);
            dataAdapter.Fill(ds);

			// Fill names the tables Table and Table1. Renaming them lets the handler find Orders
			// by name.
			ds.Tables[0].TableName = "Customers";
			ds.Tables[1].TableName = "Orders";

			CustomerDataGrid.DataSource = ds.Tables["Customers"];
			CustomerDataGrid.DataBind();
		}
		#endregion **********************************************

		#region DataGrid Handlers *******************************
		/// <summary>
		/// Fires once per grid item during DataBind. Header and footer items are skipped, so only
		/// data rows get a child grid.
		/// </summary>
		protected void CustomerDataGrid_OnItemDataBound(object sender, DataGridItemEventArgs e)
		{
			// if we're dealing with a data bound item...
			if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
			{
				// create the details data grid
				DataGrid orderDataGrid = new DataGrid();
                
				orderDataGrid.BorderWidth = Unit.Pixel(1);
				orderDataGrid.CellPadding = 4;
				orderDataGrid.CellSpacing = 0;
				orderDataGrid.GridLines = GridLines.Vertical;
				orderDataGrid.BorderColor = Color.FromName("Black");
				orderDataGrid.ItemStyle.Font.Name = "Verdana";
				orderDataGrid.ItemStyle.Font.Size = FontUnit.XSmall;
				orderDataGrid.AlternatingItemStyle.BackColor = Color.FromName("LightGray");
				orderDataGrid.ShowHeader = true;
				orderDataGrid.HeaderStyle.BackColor = Color.FromName("Black");
				orderDataGrid.HeaderStyle.ForeColor = Color.FromName("White");
				orderDataGrid.HeaderStyle.Font.Bold = true;
				orderDataGrid.HeaderStyle.Font.Size = FontUnit.XSmall;
				// Only the four explicitly added columns appear. CustomerID and the other order
				// fields are not shown.
				orderDataGrid.AutoGenerateColumns = false;

				BoundColumn orderIdColumn = new BoundColumn();
				orderIdColumn.HeaderText = "Order ID";
				orderIdColumn.DataField = "OrderID";
				orderIdColumn.ItemStyle.Wrap = false;
				orderDataGrid.Columns.Add(orderIdColumn);

				BoundColumn orderDateColumn = new BoundColumn();
				orderDateColumn.HeaderText = "Order Date";
				orderDateColumn.DataField = "OrderDate";
                // {0:d} shows the current culture's short date pattern and drops the time part.
                orderDateColumn.DataFormatString = "{0:d}";
				orderDateColumn.ItemStyle.Wrap = false;
				orderDataGrid.Columns.Add(orderDateColumn);

				BoundColumn requiredDateColumn = new BoundColumn();
				requiredDateColumn.HeaderText = "Required Date";
				requiredDateColumn.DataField = "RequiredDate";
                requiredDateColumn.DataFormatString = "{0:d}";
				requiredDateColumn.ItemStyle.Wrap = false;
				orderDataGrid.Columns.Add(requiredDateColumn);

				BoundColumn shippedDateColumn = new BoundColumn();
				shippedDateColumn.HeaderText = "Shipped Date";
				shippedDateColumn.DataField = "ShippedDate";
                shippedDateColumn.DataFormatString = "{0:d}";
				shippedDateColumn.ItemStyle.Wrap = false;
				orderDataGrid.Columns.Add(shippedDateColumn);

				// set the order data view
				DataView orderDataView = ds.Tables["Orders"].DefaultView;
				// Every child grid shares the one DefaultView, so each row resets RowFilter and
				// binds immediately, before the next row changes it. Example: a first cell of
				// ABCDE gives the filter CustomerID='ABCDE'.
				orderDataView.RowFilter = "CustomerID='" + e.Item.Cells[0].Text + "'";
				orderDataGrid.DataSource = orderDataView;
				orderDataGrid.DataBind();

				// add the data grid to the order cell control collection
				e.Item.Cells[3].Controls.Add(orderDataGrid);
			}
		}
		#endregion		*******************************			
	}
}
