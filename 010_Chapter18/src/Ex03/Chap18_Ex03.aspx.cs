/*
 * Shows a parent table and a child table from the database in two grids, and when a row is
 * selected in either grid, shows its related rows in DataGrid3. GetDsParentChild loads both tables
 * and links them with a relation from Parent.id to Child.parentId. It runs on the first request
 * and again in each selection handler, because the DataSet is not kept between requests. Each
 * handler reads the selected id, follows the relation in the needed direction and copies the rows
 * it finds into an empty copy of the target table for binding.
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

namespace Chapter18.Ex03
{
	public class Chap18_Ex03 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.DataGrid DataGrid3;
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

				DataGrid2.DataSource = ds;
				DataGrid2.DataMember = "Child";
				DataGrid2.DataBind();
			}
		}

		private DataSet GetDsParentChild()
		{
			String connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];
			SqlConnection conn = new SqlConnection(connStr);

			SqlDataAdapter da1 = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_PARENT", conn);
			SqlDataAdapter da2 = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_CHILD", conn);

			DataSet ds = new DataSet();
			da1.Fill(ds, "Parent");
			da2.Fill(ds, "Child");

			// The relation also adds a foreign key constraint, so Add throws if any child row has
			// a parentId with no matching parent id.
			ds.Relations.Add("ParentChildRelation", 
				ds.Tables["Parent"].Columns["id"],
				ds.Tables["Child"].Columns["parentId"]);

			return ds;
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
			this.DataGrid1.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid_ItemDataBound);
			this.DataGrid2.SelectedIndexChanged += new System.EventHandler(this.DataGrid2_SelectedIndexChanged);
			this.DataGrid2.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid_ItemDataBound);
			this.DataGrid3.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.DataGrid_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void DataGrid1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataSet ds = GetDsParentChild();

			DataGrid grd = (DataGrid) sender;
			DataGridItem dgi = grd.Items[grd.SelectedIndex];
			// The id is read from the second cell of the selected row; if no parent row has that
			// id, indexing the Select result at 0 throws.
			int selectedId = int.Parse(dgi.Cells[1].Text);

			DataRow dr = ds.Tables["Parent"].Select("id=" + selectedId)[0];
			DataRow[] drc = dr.GetChildRows("ParentChildRelation");

			DataTable dt = ds.Tables["Child"].Clone(); // clone preserves constraints
			foreach (DataRow drow in drc)
				dt.ImportRow(drow);

			DataGrid3.DataSource = dt.DefaultView;
			DataGrid3.DataBind();
		}

		private void DataGrid2_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataSet ds = GetDsParentChild();

			DataGrid grd = (DataGrid) sender;
			DataGridItem dgi = grd.Items[grd.SelectedIndex];
			int selectedId = int.Parse(dgi.Cells[1].Text);

			DataRow dr = ds.Tables["Child"].Select("id=" + selectedId)[0];
			// Through this relation a child has at most one parent, so a single row is copied.
			DataRow drp = dr.GetParentRow("ParentChildRelation");

			DataTable dt = ds.Tables["Parent"].Clone(); // clone preserves constraints
			dt.ImportRow(drp);

			DataGrid3.DataSource = dt.DefaultView;
			DataGrid3.DataBind();
		}

		private void DataGrid_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			ListItemType type = e.Item.ItemType;
			// Header, footer, pager and separator rows are left as they are; only rows that show
			// data are encoded.
			if (type != ListItemType.Item && type != ListItemType.AlternatingItem
				&& type != ListItemType.SelectedItem && type != ListItemType.EditItem)
				return;

			foreach (TableCell cell in e.Item.Cells)
			{
				// Cells holding controls are skipped. "&nbsp;" is what the grid writes for an
				// empty cell, and encoding it would show the text "&nbsp;" instead of a blank.
				if (cell.Controls.Count == 0 && cell.Text != "&nbsp;")
					cell.Text = HttpUtility.HtmlEncode(cell.Text);
			}
		}
	}
}
