/*
 * Shows a product grid where each product row holds a nested order grid. On the first request the
 * parent grid is bound, and its per-row ItemDataBound handler queries and binds that product's
 * orders. ItemCreated runs for every row on every request, including postbacks where rows are
 * rebuilt from view state, and it attaches the child grid's handlers each time. This is why a
 * later selection in an inner grid reaches dgChild_SelectedIndexChanged.
 */
#define DEBUG
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;	
using System.Data.SqlClient;


namespace Chapter20.Ex11 {
    public class Chap19_Ex11 : System.Web.UI.Page{
		protected System.Web.UI.WebControls.DataGrid datgrdParent;
	
		private void Page_Load(object sender, System.EventArgs e) {
			if (!IsPostBack) {
				// Disposing the reader at the end of the block also closes its connection, because
				// GetParentData opened it with CommandBehavior.CloseConnection.
				using (SqlDataReader sdr=GetParentData()) {
					datgrdParent.DataSource=sdr;
					datgrdParent.DataBind();
				}
			}
		}
		/// <summary>
		/// Opens a connection and hands ownership of it to the returned reader, so the caller must
		/// dispose the reader to release the connection.
		/// </summary>
		private SqlDataReader GetParentData() {
			string connString=ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sql="select * from tbDataPresentation2";
			SqlConnection conn = new SqlConnection(connString);
			SqlCommand cmd = new SqlCommand(sql, conn);
			conn.Open();
			SqlDataReader sdr=cmd.ExecuteReader(CommandBehavior.CloseConnection);
			return sdr;
		}
		private SqlDataReader GetChildData(int prodId) {
			string connString=ConfigurationSettings.AppSettings["SqlConnectionString"];
			// prodId is an int, so the concatenated text can only be a number.
			string sql="select * from tbDataPresentation2_Orders where prodId="+prodId;
			SqlConnection conn = new SqlConnection(connString);
			SqlCommand cmd = new SqlCommand(sql, conn);
			conn.Open();
			SqlDataReader sdr=cmd.ExecuteReader(CommandBehavior.CloseConnection);
			return sdr;
		}
		protected override void OnInit(EventArgs e) {
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent(){    
			this.datgrdParent.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.datgrdParent_ItemCreated);
			this.datgrdParent.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.datgrdParent_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		/// <summary>
		/// Header, footer and pager rows have no data row behind them, so only item and alternating
		/// rows look up a child grid and bind orders. The child grid is expected in cell 1 under
		/// the ID "datgrdChild".
		/// </summary>
		private void datgrdParent_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
			if (e.Item.ItemType==ListItemType.AlternatingItem || e.Item.ItemType==ListItemType.Item) {
				DataGrid datgrdParentRef=(DataGrid)sender;
				DataGrid datgrdChildRef=(DataGrid)e.Item.Cells[1].FindControl("datgrdChild");
				if (e.Item.ItemType==ListItemType.AlternatingItem)
					datgrdChildRef.HeaderStyle.BackColor=Color.YellowGreen;
				// DataKeys is indexed by the row's ItemIndex and holds the key field configured on
				// the grid, which is cast to int here as the product id.
				int prodId=(int)datgrdParentRef.DataKeys[e.Item.ItemIndex];
				using (SqlDataReader sdr=GetChildData(prodId)) {
					datgrdChildRef.DataSource=sdr;
					datgrdChildRef.DataBind();
				}
			}
		}
		/// <summary>
		/// Rows bound from a data reader expose a DbDataRecord as DataItem, which is why the cast
		/// holds. Cell 3 receives the formatted purchase date.
		/// </summary>
		private void dgChild_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
			if (e.Item.ItemType==ListItemType.AlternatingItem || e.Item.ItemType==ListItemType.Item) {
				DbDataRecord dr=(DbDataRecord)e.Item.DataItem;
				string purchaseDate=((DateTime)dr["purchaseDate"]).ToString("yyyy년MM월dd일");
				e.Item.Cells[3].Text=purchaseDate;
			}
		}
		private void dgChild_SelectedIndexChanged(object sender, System.EventArgs e) {
			DataGrid datgrdChildRef=(DataGrid)sender;
			// Walks up from the inner grid to the TableCell that holds it and then to the parent
			// DataGridItem, whose ItemIndex selects the product key.
			DataGridItem dataGridItemRef=(DataGridItem)((TableCell )((Control)sender).Parent).Parent;
			int prodId=(int)datgrdParent.DataKeys[dataGridItemRef.ItemIndex];
			Response.Write("선택정보 : datgrdParent의 ID="+prodId+", datgrdChild의 인덱스="+datgrdChildRef.SelectedIndex+", datgrdChild의 ID="+datgrdChildRef.DataKeys[datgrdChildRef.SelectedIndex] +"<br>");
		}
		private void datgrdParent_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
			if (e.Item.ItemType==ListItemType.AlternatingItem || e.Item.ItemType==ListItemType.Item) {
				DataGrid datgrdChildRef=(DataGrid)e.Item.Cells[1].FindControl("datgrdChild");
				datgrdChildRef.ItemDataBound+=new DataGridItemEventHandler(dgChild_ItemDataBound);
				datgrdChildRef.SelectedIndexChanged+=new EventHandler(dgChild_SelectedIndexChanged);
			}
		}
	}
}
