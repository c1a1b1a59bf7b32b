/*
 * Builds the parent/child DataSet entirely in memory and shows it in three grids: DataGrid1 lists
 * parents, DataGrid2 lists children, and selecting a row in either grid shows its related rows in
 * DataGrid3. GetDsParentChild defines both tables with auto-numbered primary keys, links them with
 * a relation and adds sample rows. It runs again on every selection postback. The seeds and the
 * row order are fixed, so each rebuild gives the rows the same ids, and an id read from a grid
 * finds its row.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter18.Ex04
{
	public class Chap18_Ex04 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.DataGrid DataGrid2;
		protected System.Web.UI.WebControls.DataGrid DataGrid3;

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
			DataSet ds = new DataSet();

			DataTable dtParent = new DataTable("Parent");

			// Seed 1 and step 1 number the rows 1, 2, 3 in the order they are added, since the
			// loops below never set id.
			DataColumn dc = new DataColumn("id", typeof(int));
			dc.AutoIncrement = true;
			dc.AutoIncrementSeed = 1;
			dc.AutoIncrementStep = 1;
			dc.Unique = true;
			dtParent.Columns.Add(dc);

			DataTable dtChild;

			//PrimaryKey 설정
			dtParent.PrimaryKey = new DataColumn[] {dc};

			dc = new DataColumn("stringValue", typeof(string));
			dc.MaxLength = 50;
			dtParent.Columns.Add(dc);
			
			dc = new DataColumn("dateTimeValue", typeof(DateTime));
			dtParent.Columns.Add(dc);

			// Child 테이블 ********************
			dtChild = new DataTable("Child");

			dc = new DataColumn("id", typeof(int));
			dc.AutoIncrement = true;
			dc.AutoIncrementSeed = 1;
			dc.AutoIncrementStep = 1;
			dc.Unique = true;
			dtChild.Columns.Add(dc);

			dtChild.PrimaryKey = new DataColumn[]{dc};

			dc = new DataColumn("parentId", typeof(int));
			dc.AllowDBNull = false;
			dtChild.Columns.Add(dc);
			
			dc = new DataColumn("stringValue", typeof(string));
			dc.MaxLength = 50;
			dtChild.Columns.Add(dc);
			// Child 테이블 완료 ********************

			ds.Tables.Add(dtParent);
			ds.Tables.Add(dtChild);
			
			// Both tables must be in the set before the relation is added; the relation also
			// creates a foreign key constraint, so every child parentId must match an existing
			// parent id.
			ds.Relations.Add("ParentChildRelation", 
				ds.Tables["Parent"].Columns["id"],
				ds.Tables["Child"].Columns["parentId"]);

			for (int i=0; i<3; i++) 
			{
				DataRow dr = dtParent.NewRow();

				dr["stringValue"] = "Parent 테스트 값 " + (i+1);
				// DateTime.Now is read again on each rebuild, so this column's values differ from
				// one request to the next.
				dr["dateTimeValue"] = DateTime.Now;
				dtParent.Rows.Add(dr);
			}

			for (int i=0; i<5; i++) 
			{
				DataRow dr = dtChild.NewRow();

				dr["stringValue"] = "Child 테스트 값 " + (i+1);
				// Integer division pairs children with parents: i = 0 and 1 give parent 1, i = 2
				// and 3 give parent 2, and i = 4 gives parent 3.
				dr["parentId"] = (i+2)/2;
				dtChild.Rows.Add(dr);
			}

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
			this.DataGrid2.SelectedIndexChanged += new System.EventHandler(this.DataGrid2_SelectedIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void DataGrid1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DataSet ds = GetDsParentChild();

			DataGrid grd = (DataGrid) sender;
			DataGridItem dgi = grd.Items[grd.SelectedIndex];
			int selectedId = int.Parse(dgi.Cells[1].Text);

			// Select on the rebuilt table finds the row whose id is shown in the second cell of
			// the selected grid row.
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
			DataRow drp = dr.GetParentRow("ParentChildRelation");

			DataTable dt = ds.Tables["Parent"].Clone(); // clone preserves constraints
			dt.ImportRow(drp);

			DataGrid3.DataSource = dt.DefaultView;
			DataGrid3.DataBind();
		}
	}
}
