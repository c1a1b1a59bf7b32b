/*
 * Works like a parent and child page whose grids show parent rows and the selected parent's
 * children, with child editing, deletion and insertion, but through the typed ParentChildDS set,
 * whose named tables, typed rows and key lookups replace string column names. Every handler
 * reloads both tables from the database, and BindChild filters the children by the id in the
 * selected parent row. Only grid selection and edit index persist between postbacks. Writes go
 * through an adapter whose commands a command builder derives.
 */
namespace Chapter18.Ex08
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		Summary description for Chap18_Ex08.
	/// </summary>
	public class Chap18_Ex08 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.DataGrid DataGrid2;
		protected System.Web.UI.WebControls.TextBox txtNewValue;
		protected System.Web.UI.WebControls.Button btnInsert;

		#region Web Form Designer generated code
		
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.DataGrid1.SelectedIndexChanged += new System.EventHandler(this.DataGrid1_SelectedIndexChanged);
			this.DataGrid2.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid2_CancelCommand);
			this.DataGrid2.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid2_EditCommand);
			this.DataGrid2.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid2_UpdateCommand);
			this.DataGrid2.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid2_DeleteCommand);
			this.DataGrid2.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid_ItemDataBound);
			this.btnInsert.Click += new System.EventHandler(this.btnInsert_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// Bound on the first request only; later postbacks rely on view state keeping the grid and
		/// its selected index.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack)
			{
				DataGrid1.DataSource = GetDsParentChild();
				DataGrid1.DataMember = "Parent";
				DataGrid1.DataBind();
			}
		}

		/// <summary>
		/// No relation is added here; the typed parent row's GetChildRows supplies the child lookup
		/// in BindChild.
		/// </summary>
		private ParentChildDS GetDsParentChild()
		{
			System.Data.SqlClient.SqlConnection con = 
				new System.Data.SqlClient.SqlConnection(
				System.Configuration.ConfigurationSettings.AppSettings["SqlConnectionString"]);

			System.Data.SqlClient.SqlDataAdapter parentAdapter = 
				new System.Data.SqlClient.SqlDataAdapter(
				"SELECT * FROM tbADO_TUT_3_PARENT", con);
			System.Data.SqlClient.SqlDataAdapter childAdapter = 
				new System.Data.SqlClient.SqlDataAdapter(
				"SELECT * FROM tbADO_TUT_3_CHILD", con);

			ParentChildDS ds = new ParentChildDS();

			// FillSchema before Fill loads the key columns that FindByid looks rows up by.
			parentAdapter.FillSchema(ds, SchemaType.Source, "Parent");
			parentAdapter.Fill(ds, "Parent");
			childAdapter.FillSchema(ds, SchemaType.Source, "Child");
			childAdapter.Fill(ds, "Child");

			return ds;
		}

		private int GetSelectedParentID()
		{
			DataGridItem dgItem = DataGrid1.Items[DataGrid1.SelectedIndex];

			// The second cell of the selected parent row holds its id, so "3" gives 3.
			return int.Parse(dgItem.Cells[1].Text);
		}

		private void BindChild(ParentChildDS ds)
		{
			int parentID = GetSelectedParentID();
			// For id 3 this returns the parent keyed 3, and GetChildRows then returns each child
			// with parentId 3.
			ParentChildDS.ParentRow parentRow = ds.Parent.FindByid(parentID);

			ParentChildDS.ChildRow[] childRows = parentRow.GetChildRows();
			// Clone copies only the schema, so the grid shows a table holding just this parent's
			// children.
			DataTable childTable = ds.Child.Clone();
			foreach (ParentChildDS.ChildRow dr in childRows)
				childTable.ImportRow(dr);
			
			DataGrid2.DataSource = childTable.DefaultView;
			DataGrid2.DataBind();
		}

		private void DataGrid1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			ParentChildDS ds = GetDsParentChild();
			BindChild(ds);
		}

		/// <summary>
		/// Encodes the plain text of data, selected and edit row cells as HTML, leaving cells with
		/// controls and the grid's "&amp;nbsp;" for empty cells untouched.
		/// </summary>
		private void DataGrid_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			ListItemType type = e.Item.ItemType;
			if (type != ListItemType.Item && type != ListItemType.AlternatingItem
				&& type != ListItemType.SelectedItem && type != ListItemType.EditItem)
				return;

			foreach (TableCell cell in e.Item.Cells)
			{
				if (cell.Controls.Count == 0 && cell.Text != "&nbsp;")
					cell.Text = HttpUtility.HtmlEncode(cell.Text);
			}
		}

		private void DataGrid2_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			System.Data.SqlClient.SqlConnection con = 
				new System.Data.SqlClient.SqlConnection(
				System.Configuration.ConfigurationSettings.AppSettings["SqlConnectionString"]);

			System.Data.SqlClient.SqlDataAdapter adapter = 
				new System.Data.SqlClient.SqlDataAdapter(
				"SELECT * FROM tbADO_TUT_3_CHILD", con);
			// The builder attached to the adapter supplies the delete, update and insert commands
			// Update runs.
			System.Data.SqlClient.SqlCommandBuilder cb = new System.Data.SqlClient.SqlCommandBuilder(adapter);

			ParentChildDS ds = GetDsParentChild();

			// The third cell's text, parsed as an integer, is the child's key.
			int childNumValue = int.Parse(e.Item.Cells[2].Text);
			ParentChildDS.ChildRow childRow = ds.Child.FindByid(childNumValue);
			childRow.Delete();
			adapter.Update(ds, "Child");

			BindChild(ds);
		}

		private void DataGrid2_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			((DataGrid)source).EditItemIndex = e.Item.ItemIndex;

			ParentChildDS ds = GetDsParentChild();
			BindChild(ds);
		}

		private void DataGrid2_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			System.Data.SqlClient.SqlConnection con = 
				new System.Data.SqlClient.SqlConnection(
				System.Configuration.ConfigurationSettings.AppSettings["SqlConnectionString"]);

			System.Data.SqlClient.SqlDataAdapter adapter = 
				new System.Data.SqlClient.SqlDataAdapter(
				"SELECT * FROM tbADO_TUT_3_CHILD", con);
			System.Data.SqlClient.SqlCommandBuilder cb = new System.Data.SqlClient.SqlCommandBuilder(adapter);

			ParentChildDS ds = GetDsParentChild();

			int childNumValue = int.Parse(e.Item.Cells[2].Text);
			ParentChildDS.ChildRow childRow = ds.Child.FindByid(childNumValue);

			// In edit mode the fifth cell's first control is the text box holding the new value.
			TextBox strChildStrValue = (TextBox)e.Item.Cells[4].Controls[0];

			childRow.BeginEdit();
			childRow.stringValue = strChildStrValue.Text;
			childRow.EndEdit();

			// Writes only the changed row; the edit index is then cleared so the rebind leaves
			// edit mode.
			adapter.Update(ds, "Child");

			((DataGrid)source).EditItemIndex = -1;
			BindChild(ds);
		}

		private void DataGrid2_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			((DataGrid)source).EditItemIndex = -1;

			ParentChildDS ds = GetDsParentChild();
			BindChild(ds);
		}

		private void btnInsert_Click(object sender, System.EventArgs e)
		{
			// Stops when no parent is selected, since the new child needs its id.
			if (DataGrid1.SelectedIndex < 0)
				return;

			System.Data.SqlClient.SqlConnection con = 
				new System.Data.SqlClient.SqlConnection(
				System.Configuration.ConfigurationSettings.AppSettings["SqlConnectionString"]);

			System.Data.SqlClient.SqlDataAdapter adapter = 
				new System.Data.SqlClient.SqlDataAdapter(
				"SELECT * FROM tbADO_TUT_3_CHILD", con);
			System.Data.SqlClient.SqlCommandBuilder cb = new System.Data.SqlClient.SqlCommandBuilder(adapter);

			ParentChildDS ds = GetDsParentChild();

			int parendID = GetSelectedParentID();
			// NewChildRow gives a row with the child table's columns; only parentId and
			// stringValue are set before it is added.
			ParentChildDS.ChildRow childRow = ds.Child.NewChildRow();

			childRow.parentId = parendID;
			childRow.stringValue = txtNewValue.Text;
			ds.Child.AddChildRow(childRow);

			adapter.Update(ds, "Child");

			// Reloads from the database so the shown children match what was stored.
			ds = GetDsParentChild();
			BindChild(ds);
		}
	}
}
