/*
 * Shows one DataGrid whose second column is a TemplateColumn with layouts that can be swapped. The
 * first request loads a horizontal layout from user-control files. Button1_Click picks the
 * horizontal file, the vertical file, or a code-built DataGridTemplate, and rebinds the grid each
 * time. Because assigned templates are not kept across postbacks, every switch ends with a fresh
 * bind from GetData.
 */
#define DEBUG
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;	
using System.Data.SqlClient;


namespace Chapter20.Ex12 {
    public class Chap19_Ex12 : System.Web.UI.Page{
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
    	/// <summary>
    	/// Columns read by the code-built template rows, in column order.
    	/// </summary>
    	private string[] fieldName=new string[]{"author", "price", "page", "publishDate"};
	
		private void Page_Load(object sender, System.EventArgs e) {
			if (!IsPostBack) {
				TemplateColumn tmpCol=(TemplateColumn)DataGrid1.Columns[1];
				tmpCol.ItemTemplate=LoadTemplate("TemplateHorizontal.ascx");
				tmpCol.HeaderTemplate=LoadTemplate("TemplateHorizontalHeader.ascx");
				
				using (SqlDataReader sdr=GetData()) {
					DataGrid1.DataSource=sdr;
					DataGrid1.DataBind();
				}
			}
		}
		private SqlDataReader GetData() {
			string connString=ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sql="select * from tbDataPresentation2";
			SqlConnection conn = new SqlConnection(connString);
			SqlCommand cmd = new SqlCommand(sql, conn);
			conn.Open();
			SqlDataReader sdr=null;
			sdr=cmd.ExecuteReader(CommandBehavior.CloseConnection);
			return sdr;
		}
		protected override void OnInit(EventArgs e) {
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent(){    
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		private void DataGrid1_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e) {
			ListItemType lit=e.Item.ItemType;
			if (lit==ListItemType.AlternatingItem || lit==ListItemType.Item) {
				// The drop-down value sets how many Literal controls, named colValue0 upward, are
				// filled, and it may not exceed the four entries of fieldName. For example, a
				// value of 2 fills colValue0 with author and colValue1 with price.
				for (int i=0; i<int.Parse(DropDownList1.SelectedItem.Value); i++) {
					Literal litCtrl=(Literal)e.Item.Cells[1].FindControl("colValue"+i);
					DbDataRecord dr=(DbDataRecord)e.Item.DataItem;
					litCtrl.Text=dr[fieldName[i]].ToString();
				}
			}
		}
		private void Button1_Click(object sender, System.EventArgs e) {
			ITemplate itemTemp=null, headerTemp=null;
			switch (RadioButtonList1.SelectedItem.Value) {
				case "1":
					itemTemp=LoadTemplate("TemplateHorizontal.ascx");
					headerTemp=LoadTemplate("TemplateHorizontalHeader.ascx");
					break;
				case "2":
					itemTemp=LoadTemplate("TemplateVertical.ascx");
					headerTemp=LoadTemplate("TemplateVerticalHeader.ascx");
					break;
				case "3":
					// The code-built template gets the same column count as a string, so its
					// header and items match what DataGrid1_ItemDataBound fills.
					itemTemp=new DataGridTemplate(ListItemType.Item, DropDownList1.SelectedItem.Value);
					headerTemp=new DataGridTemplate(ListItemType.Header, DropDownList1.SelectedItem.Value);
					// Only this layout needs values pushed into Literals after binding, so the
					// handler is attached here just before the bind below.
					DataGrid1.ItemDataBound+=new DataGridItemEventHandler(DataGrid1_ItemDataBound);
					break;
			}
			// If no case matched, both templates are null here.
			TemplateColumn tmpCol=(TemplateColumn)DataGrid1.Columns[1];
			tmpCol.ItemTemplate=itemTemp;
			tmpCol.HeaderTemplate=headerTemp;
			
			using (SqlDataReader sdr=GetData()) {
				DataGrid1.DataSource=sdr;
				DataGrid1.DataBind();
			}
		}		
    }
}
