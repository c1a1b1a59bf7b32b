/*
 * Page that shows one customer's orders, each with a nested grid of its order lines. Page_Load
 * reads the customerid query value and fetches the orders and the joined order-detail rows in one
 * parameterized batch. It then binds the orders. During that binding, the item-data-bound handler
 * filters the shared OrderDetail view by the order ID in the row's first cell and adds a child
 * grid to the second cell. Both tables live in the page-level DataSet, which is filled before
 * binding starts.
 */
namespace DayOfDotNet
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.ComponentModel;
	using System.Configuration;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Drawing;

	public class OrderDetailDataGrid : System.Web.UI.Page
	{
		#region Controls ****************************************

		// INNER CASES
		// -----------	
		protected DataGrid OrderDataGrid;
		// -----------		


		#endregion **********************************************

		#region Event Handlers **********************************

        DataSet ds = new DataSet();
		private string customerId;

		/// <summary>
		/// If customerid is absent from the query string, the indexer returns null and ToString
		/// throws NullReferenceException.
		/// </summary>
		private void Page_Load(object sender, EventArgs e)
		{
			// get customerid from pass parameters
			customerId = Context.Request.QueryString["customerid"].ToString();
			
			// The second statement computes SubTotal per line as UnitPrice * (1 - Discount) *
			// Quantity, for example 10.00 * (1 - 0.25) * 4 = 30.00. It joins back to Orders so
			// that only this customer's lines come back.
			string selectCmd = "SELECT * FROM Orders WHERE CustomerID = @customerId; " +
				"SELECT [Orders].CustomerID, " +
				"[Order Details].OrderID, " +
				"[Order Details].ProductID, " +
				"[Products].ProductName, " +
				"[Categories].CategoryName, " +
				"[Order Details].UnitPrice, " +
				"[Order Details].Quantity, " +
				"[Order Details].Discount, " +
				"[Order Details].UnitPrice * (1 - [Order Details].Discount) * " +
				"[Order Details].Quantity AS SubTotal " +
				"FROM [Order Details] INNER JOIN [Products] ON [Order Details].ProductID = Products.ProductID " +
				"INNER JOIN [Categories] ON Products.CategoryID = Categories.CategoryID " +
				"INNER JOIN [Orders] ON [Order Details].OrderID = [Orders].OrderID WHERE [Orders].CustomerID = @customerId";

			string connString = ConfigurationSettings.AppSettings["NWDConString"];

            SqlDataAdapter dataAdapter = new SqlDataAdapter(selectCmd, connString);
            // One @customerId parameter, typed NChar of length 5, serves both statements in the
            // batch.
            dataAdapter.SelectCommand.Parameters.Add(new SqlParameter("@customerId", SqlDbType.NChar, 5)).Value = customerId;
            
            dataAdapter.Fill(ds);

			// Fill names the result sets Table and Table1 in statement order. Renaming them lets
			// the code below look each one up by name.
			ds.Tables[0].TableName = "Orders";
			ds.Tables[1].TableName = "OrderDetail";

            // Writes row counts to the ASP.NET trace output, which is visible only when tracing is
            // enabled.
            Trace.Warn("Orders: " + ds.Tables["Orders"].Rows.Count.ToString());
            Trace.Warn("OrderDetail: " + ds.Tables["OrderDetail"].Rows.Count.ToString());

			OrderDataGrid.DataSource = ds.Tables["Orders"];
			OrderDataGrid.DataBind();
		}
		#endregion **********************************************

		#region DataGrid Handlers *******************************
		/// <summary>
		/// Runs for each item during the DataBind in Page_Load. Only Item and AlternatingItem rows
		/// get a child grid.
		/// </summary>
		protected void OrderDataGrid_OnItemDataBound(object sender, DataGridItemEventArgs e)
		{
			// if we're dealing with a data bound item...
			if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
			{
				// create the details data grid
				DataGrid orderDetailsDataGrid = new DataGrid();
				orderDetailsDataGrid.BorderWidth = Unit.Pixel(1);
                // The integer converts implicitly to a pixel Unit.
                orderDetailsDataGrid.Width = 640;

				orderDetailsDataGrid.CellPadding = 4;
				orderDetailsDataGrid.CellSpacing = 0;
				orderDetailsDataGrid.GridLines = GridLines.Vertical;
				orderDetailsDataGrid.BorderColor = Color.FromName("Black");
				orderDetailsDataGrid.ItemStyle.Font.Name = "Verdana";
				orderDetailsDataGrid.ItemStyle.Font.Size = FontUnit.XSmall;
				orderDetailsDataGrid.AlternatingItemStyle.BackColor = Color.FromName("LightGray");
				orderDetailsDataGrid.ShowHeader = true;
				orderDetailsDataGrid.HeaderStyle.BackColor = Color.FromName("Black");
				orderDetailsDataGrid.HeaderStyle.ForeColor = Color.FromName("White");
				orderDetailsDataGrid.HeaderStyle.Font.Bold = true;
				orderDetailsDataGrid.HeaderStyle.Font.Size = FontUnit.XSmall;
				// Only the explicitly added columns show. The CustomerID and OrderID fields of the
				// detail rows are left out.
				orderDetailsDataGrid.AutoGenerateColumns = false;

				BoundColumn productIDColumn = new BoundColumn();
				productIDColumn.HeaderText = "ID";
				productIDColumn.DataField = "ProductID";
				productIDColumn.ItemStyle.Wrap = false;
				orderDetailsDataGrid.Columns.Add(productIDColumn);

				BoundColumn productColumn = new BoundColumn();
				productColumn.HeaderText = "Product";
				productColumn.DataField = "ProductName";
				productColumn.ItemStyle.Wrap = true;
				orderDetailsDataGrid.Columns.Add(productColumn);

				BoundColumn categoryColumn = new BoundColumn();
				categoryColumn.HeaderText = "Category";
				categoryColumn.DataField = "CategoryName";
				categoryColumn.ItemStyle.Wrap = false;
				orderDetailsDataGrid.Columns.Add(categoryColumn);

				BoundColumn unitPriceColumn = new BoundColumn();
				unitPriceColumn.HeaderText = "Unit Price";
				unitPriceColumn.DataField = "UnitPrice";
                // {0:c} formats the value as currency in the current culture.
                unitPriceColumn.DataFormatString = "{0:c}";
				unitPriceColumn.ItemStyle.Wrap = false;
				orderDetailsDataGrid.Columns.Add(unitPriceColumn);

				BoundColumn quantityColumn = new BoundColumn();
				quantityColumn.HeaderText = "Qnt";
				quantityColumn.DataField = "Quantity";
				quantityColumn.ItemStyle.Wrap = false;
				orderDetailsDataGrid.Columns.Add(quantityColumn);

				BoundColumn discountColumn = new BoundColumn();
				discountColumn.HeaderText = "Dsc";
				discountColumn.DataField = "Discount";
				// {0:p} multiplies by 100, so a stored discount of 0.25 is shown as 25 percent.
				discountColumn.DataFormatString = "{0:p}";
				discountColumn.ItemStyle.Wrap = false;
				orderDetailsDataGrid.Columns.Add(discountColumn);

				BoundColumn subTotalColumn = new BoundColumn();
				subTotalColumn.HeaderText = "SubTotal";
				subTotalColumn.DataField = "SubTotal";
				subTotalColumn.DataFormatString = "{0:c}";
				subTotalColumn.ItemStyle.Wrap = false;
				orderDetailsDataGrid.Columns.Add(subTotalColumn);
				
				// set the order detail data view
				DataView orderDetailDataView = ds.Tables["OrderDetail"].DefaultView;
				// The shared view's filter is replaced for each order row and bound at once, so
				// each child grid shows only that order's lines. Example: a first cell of 10250
				// gives the filter OrderID='10250'.
				orderDetailDataView.RowFilter = "OrderID='" + e.Item.Cells[0].Text + "'";
				orderDetailsDataGrid.DataSource = orderDetailDataView;
				orderDetailsDataGrid.DataBind();

				// add the data grid to the detail cell control collection
				e.Item.Cells[1].Controls.Add(orderDetailsDataGrid);
			}
		}
		#endregion		*******************************			
	}
}
