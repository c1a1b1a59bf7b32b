namespace Chapter20.Ex04
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;
	using System.Configuration;


	public class Chap20_Ex04 : System.Web.UI.Page
	{
		// OrdersRow 중 출력할 Row 수 Row의 수를 상수로 정의합니다.
		const int rowCount = 5;
        protected System.Web.UI.WebControls.DataGrid DataGrid1;
        protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;

        private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack) 
			{
				DataGrid1.PageSize = rowCount;
				BindGrid (1);
			}
		}

		private void BindGrid (int pageIndex) 
		{
			DataGrid1.VirtualItemCount = GetRecordCount();
			using (SqlDataReader dataReader = CreateDataSource (pageIndex))
			{
				DataGrid1.DataSource = dataReader;
				DataGrid1.DataBind();
			}
		}

		private SqlDataReader CreateDataSource(int pageIndex) 
		{
			string sqlConnectString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			
			SqlConnection sqlConnection = new SqlConnection (sqlConnectString);
			SqlCommand sqlCommand = new SqlCommand ("GetPagePortionInOrders", sqlConnection);
			sqlCommand.CommandType = CommandType.StoredProcedure;

			sqlCommand.Parameters.Add (new SqlParameter ("@PAGE", SqlDbType.Int, 4));
			sqlCommand.Parameters["@PAGE"].Value = pageIndex;
			sqlCommand.Parameters.Add (new SqlParameter ("@ROW_COUNT", SqlDbType.Int, 4));
			sqlCommand.Parameters["@ROW_COUNT"].Value = rowCount;

			sqlConnection.Open ();
			SqlDataReader dataReader = sqlCommand.ExecuteReader (CommandBehavior.CloseConnection);
			return dataReader;
		}

		private int GetRecordCount() 
		{
			string sqlConnectString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sqlCommand = "select count(*) from tbDataPresentation2_Orders";
			
			SqlConnection sqlConnection = new SqlConnection (sqlConnectString);
			SqlCommand sqlCommand1 = new SqlCommand (sqlCommand, sqlConnection);
			sqlConnection.Open ();
			int recordCount = (int)sqlCommand1.ExecuteScalar ();
			sqlConnection.Close ();
			return recordCount;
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
			this.DataGrid1.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.DataGrid1_PageIndexChanged);
			this.RadioButtonList1.SelectedIndexChanged += new System.EventHandler(this.RadioButtonList1_SelectedIndexChanged);
			this.ID = "Chap20_Ex04";
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		// DataGrid의 PageIndexChanged Event Handler입니다.
		private void DataGrid1_PageIndexChanged (object source, DataGridPageChangedEventArgs e)
		{
			// Assign the new page index to be the CurrentPageIndex and
			// re-bind the data to make the selected page display.
			DataGrid1.CurrentPageIndex = e.NewPageIndex;
			BindGrid (e.NewPageIndex+1);
		}

		// ModeSelect RadioButtonList의 SelectedIndexChanged Event Handler입니다.
		private void RadioButtonList1_SelectedIndexChanged (object sender, EventArgs e)
		{
			// DataGrid의 PagingMode를 설정합니다.
			// RadioButtonList에서 숫자로 Page를 선택하면 NumericPages로 설정하고
			// RadioButtonList에서 이전, 다음으로 Page를 선택하면 NextPrev로 설정합니다.
			if (RadioButtonList1.SelectedItem.Value=="1")
				DataGrid1.PagerStyle.Mode = PagerMode.NumericPages;
			else
				DataGrid1.PagerStyle.Mode = PagerMode.NextPrev;
			BindGrid(DataGrid1.CurrentPageIndex+1);
		}

		// DataGrid의 ItemCommand Event Handler입니다.
		// DataGrid.EditItemTemplate으로 정의되지 않은 버튼에 대한 Event를 일괄 처리합니다.
		private void DataGrid1_ItemCommand (object source, DataGridCommandEventArgs e) 
		{
			Response.Write ("CommandName : " + e.CommandName + "<br>CommandArgument : " + e.CommandArgument);
		}
	}
}
