/*
 * Lists parent rows from the database and lets the user view, add, edit and delete the children of
 * the selected parent. Every handler reloads both tables through GetDsParentChild, because no
 * DataSet is kept between requests. BindChild then rebinds DataGrid2 with the children of
 * whichever row DataGrid1 has selected. Each change marks one row in the fresh DataSet and hands
 * it to a DataAdapter that has only the matching command set, with parameters mapped to columns by
 * SourceColumn.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Configuration;

namespace Chapter18.Ex05
{
	public class Chap18_Ex05 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.Button btnInsert;
		protected System.Web.UI.WebControls.TextBox txtNewValue;
		protected System.Web.UI.WebControls.DataGrid DataGrid2;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			if (!Page.IsPostBack) 
			{
				DataSet ds = GetDsParentChild();

				DataGrid1.DataSource = ds;
				DataGrid1.DataMember = "Parent";
				DataGrid1.DataBind();
			}
		}

		private DataSet GetDsParentChild()
		{
			String connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];

			SqlConnection conn = new SqlConnection(connStr);

			SqlDataAdapter da1 = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_PARENT", conn);
			SqlDataAdapter da2 = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_CHILD", conn);

			DataSet ds = new DataSet();
			// FillSchema loads the table's primary key before Fill; Rows.Find in BindChild and in
			// the change handlers needs that key.
			da1.FillSchema(ds, SchemaType.Source, "Parent");
			da1.Fill(ds, "Parent");

			da2.FillSchema(ds, SchemaType.Source, "Child");
			da2.Fill(ds, "Child");

			ds.Relations.Add("ParentChildRelation", 
				ds.Tables["Parent"].Columns["id"],
				ds.Tables["Child"].Columns["parentId"]);

			return ds;
		}

		private int GetSelectedParentID()
		{
			// Needs a selected parent, because with SelectedIndex at -1 the indexer throws;
			// btnInsert_Click checks this first, and DataGrid2 only gets rows after a selection.
			DataGridItem dgi = DataGrid1.Items[DataGrid1.SelectedIndex];
			int parentId = int.Parse(dgi.Cells[1].Text);

			return parentId;
		}

		private void BindChild(DataSet ds)
		{
			int parentId = GetSelectedParentID();

			// Find looks up the row by the primary key from FillSchema and returns null when no
			// parent has that id.
			DataRow dr = ds.Tables["Parent"].Rows.Find(parentId);
			DataRow[] drc = dr.GetChildRows("ParentChildRelation");

			DataTable dt = ds.Tables["Child"].Clone();
			foreach (DataRow drow in drc) 
			{ 
				dt.ImportRow(drow);
			}

			DataGrid2.DataSource = dt.DefaultView;
			DataGrid2.DataBind();
		}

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
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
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

		private void DataGrid1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataSet ds = GetDsParentChild();

			BindChild(ds);
		}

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
			String sqlStr = "delete from tbADO_TUT_3_CHILD where id=@id";
			String connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];

			
			SqlConnection conn = new SqlConnection(connStr);

			SqlDataAdapter da1 = new SqlDataAdapter();
			SqlCommand cmd = new SqlCommand(sqlStr, conn);

			SqlParameter param = new SqlParameter("@id", SqlDbType.Int);
			param.SourceColumn = "id";
			cmd.Parameters.Add(param);
			
			da1.DeleteCommand = cmd;

			DataSet ds = GetDsParentChild();
			// The third cell of the clicked row is expected to hold the child id, and its text is
			// passed to Find as the key.
			string deleteValue = e.Item.Cells[2].Text;
			
			DataRow dr = ds.Tables["Child"].Rows.Find(deleteValue);
			dr.Delete();

			// The DataSet was just loaded, so the deleted row is its only change and Update needs
			// no command besides DeleteCommand; @id takes its value from that row's id column.
			da1.Update(ds, "Child");

			BindChild(ds);
		}

		private void DataGrid2_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			DataGrid grd = (DataGrid) source;
			// Setting the edit index and then rebinding is what makes the grid render that row
			// with edit controls.
			grd.EditItemIndex = e.Item.ItemIndex;

			DataSet ds = GetDsParentChild();
			BindChild(ds);
		}

		private void DataGrid2_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			String sqlStr = "update tbADO_TUT_3_CHILD set stringValue=@stringValue where id=@id";
			String connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];

			SqlConnection conn = new SqlConnection(connStr);
			
			SqlDataAdapter da1 = new SqlDataAdapter();
			SqlCommand cmd = new SqlCommand(sqlStr, conn);

			SqlParameter param1, param2;

			param1 = new SqlParameter("@stringValue", SqlDbType.VarChar, 50);
			param1.SourceColumn = "stringValue"; //Update the stringValue column
			cmd.Parameters.Add(param1);

			param2 = new SqlParameter("@id", SqlDbType.Int);
			param2.SourceColumn = "id";
			cmd.Parameters.Add(param2);

			da1.UpdateCommand = cmd;

			DataSet ds = GetDsParentChild();
			
			string updateValue = e.Item.Cells[2].Text;
			DataRow dr = ds.Tables["Child"].Rows.Find(updateValue);

			// In edit mode, the fifth cell is expected to hold the grid's TextBox for the bound
			// column as its first control.
			TextBox txtBox = (TextBox) e.Item.Cells[4].Controls[0];

			dr.BeginEdit();
			dr["stringValue"] = txtBox.Text;
			dr.EndEdit();

			// Only this row is modified, so Update sends one UPDATE with the row's new stringValue
			// and its id.
			da1.Update(ds, "Child");

			DataGrid grd = (DataGrid) source;
			// Clearing the edit index before BindChild makes the row render read-only again.
			grd.EditItemIndex = -1;

			BindChild(ds);
		}

		private void DataGrid2_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			DataGrid grd = (DataGrid) source;
			grd.EditItemIndex = -1;

			DataSet ds = GetDsParentChild();
			BindChild(ds);
		}

		private void btnInsert_Click(object sender, System.EventArgs e)
		{
			// With no parent selected there is no parentId for the new child, so the click does
			// nothing.
			if (DataGrid1.SelectedIndex < 0)
				return;

			String sqlStr = "insert into tbADO_TUT_3_CHILD (parentId, stringValue) " + 
				"values (@parentId, @stringValue)";
			String connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];

			SqlConnection conn = new SqlConnection(connStr);
			SqlDataAdapter da1 = new SqlDataAdapter();
			SqlCommand cmd = new SqlCommand(sqlStr, conn);

			cmd.Parameters.Add(new SqlParameter("@parentId", SqlDbType.Int, 4, "parentId")); 
			cmd.Parameters.Add(new SqlParameter("@stringValue", SqlDbType.VarChar, 50, "stringValue"));

			da1.InsertCommand = cmd;

			DataSet ds = GetDsParentChild();

			// The null in the id slot lets the auto-increment column number the new row locally.
			// The INSERT does not send id, so the database assigns its own value, which is why the
			// set is reloaded before binding.
			int parentId = GetSelectedParentID();
			//Create a new row
			ds.Tables["Child"].Rows.Add(new object[] {null, parentId, txtNewValue.Text});
			//Save the new row to the database
			da1.Update(ds, "Child");
			//Rebinding DataGrid to the DataSet
			ds = GetDsParentChild();
			BindChild(ds);
		}

	}
}
