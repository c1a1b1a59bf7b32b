namespace Chapter20.Ex06
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;
	using System.Configuration;

	public class Chap19_Ex06 : System.Web.UI.Page
	{
        protected System.Web.UI.WebControls.DataGrid DataGrid1;

        private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack) 
				BindData ();
		}

		private void BindData ()
		{
			using (SqlDataReader dataReader = GetData())
			{
				DataGrid1.DataSource = dataReader;
				DataGrid1.DataBind();
			}
		}

		private SqlDataReader GetData()
		{
			// Get a SqlDataReader of all the recordset.
			string sqlConnectString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sqlCommand = "select * from tbDataPresentation2";

			SqlConnection sqlConnection = new SqlConnection (sqlConnectString);
			SqlCommand sqlCommand1 = new SqlCommand (sqlCommand, sqlConnection);
			
			sqlConnection.Open ();
			SqlDataReader dataReader = null;
			dataReader = sqlCommand1.ExecuteReader (CommandBehavior.CloseConnection);

			return dataReader;
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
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
			this.DataGrid1.ItemCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_ItemCommand);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		// DataGrid의 ItemCommand Event Handler입니다.
		// DataGrid.EditItemTemplate으로 정의되지 않은 버튼에 대한 Event를 일괄 처리합니다.
		private void DataGrid1_ItemCommand (object source, DataGridCommandEventArgs e) 
		{
			if (e.CommandName=="CheckSelected") 
			{
				CheckBox chkboxSelect;
				string sbCheckedRows;
				Response.Write ("<h3>선택된 행 정보</h3>");
				foreach (DataGridItem objItem in DataGrid1.Items) 
				{
					chkboxSelect = (CheckBox) objItem.Cells[0].FindControl ("chkboxSelect");
					if (chkboxSelect.Checked) 
					{
						sbCheckedRows = "<b>ID:</b>" + Server.HtmlEncode (Server.HtmlDecode (objItem.Cells[1].Text));
						sbCheckedRows += "<br><b>제목:</b>" + Server.HtmlEncode (Server.HtmlDecode (objItem.Cells[2].Text));
						sbCheckedRows += "<br>" + ((System.Web.UI.DataBoundLiteralControl)(objItem.Cells[3].Controls[0])).Text;
						Response.Write (sbCheckedRows + "<br>");
					}
				}
			} 
		}
	}
}
