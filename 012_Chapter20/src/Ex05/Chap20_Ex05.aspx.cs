namespace Chapter20.Ex05
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;
	using System.Configuration;


	public class Chap19_Ex05 : System.Web.UI.Page
	{
        protected System.Web.UI.WebControls.DataGrid DataGrid1;

        private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack) 
				BindData(null);
		}

		private void BindData (string sortExpr)
		{
			DataView dataView = GetData();
			if (sortExpr != null)
				dataView.Sort = GetSortExpr(sortExpr);
			DataGrid1.DataSource = dataView;
			DataGrid1.DataBind();
		}

		public DataView GetData()
		{
			//DataGrid.AllowPaging을 true로 설정하면 모든 데이타를 DataView로 반환해야 합니다.
			string sqlConnectString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sqlCommand = "select * from tbDataPresentation2";

			SqlConnection sqlConnection = new SqlConnection (sqlConnectString);
			SqlDataAdapter dataAdapter = new SqlDataAdapter (sqlCommand, sqlConnection);
			DataSet dataSet = new DataSet ();
			dataAdapter.Fill (dataSet, "DataPresentation2");

			return dataSet.Tables["DataPresentation2"].DefaultView;
		}

		// Sort시 매개변수로 사용할 Sort Name을 반환합니다.
		// DataGrid.Attributes를 이용하여 각 Field별 Direction(asc, desc)도 저장합니다.
		private string GetSortExpr (string sortField)
		{
			string sortExpr;
			string sortDir;
			
			// SortField-Sorting Field Name을 가지고 있는 Name/Value Collection입니다.
			// DataGrid.Attributes는 DataGrid.AttributeCollection을 의미하며
			// Name/Value으로 반환됩니다.
			sortExpr = DataGrid1.Attributes["SortField"];
			sortDir = DataGrid1.Attributes[sortField+"Direction"];
			if (sortExpr == sortField) 
				if (sortDir == "asc") 
					sortDir = "desc"; 
				else 
					sortDir = "asc"; 
			else 
				sortDir = "asc";  

			// SortField에 Sorting할 Field Name을 저장합니다.
			DataGrid1.Attributes["SortField"] = sortField;
			// Sorting Direction을 저장합니다.
			DataGrid1.Attributes[sortField+"Direction"] = sortDir;
			// Sort Expression을 return합니다.
			return sortField + " " + sortDir;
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
			this.DataGrid1.SortCommand += new System.Web.UI.WebControls.DataGridSortCommandEventHandler(this.DataGrid1_SortCommand);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		// DataGrid의 SortCommand Event Handler입니다.
		private void DataGrid1_SortCommand (object source, DataGridSortCommandEventArgs e)
		{
			// DataGrid에서 Sort를 해야하는 경우 DataGrid.SortExpression을 이용합니다.
			// 저장된 설정값과 현재 누른 Command에 따라 Sort Direction을 변경하여 저장합니다.
			BindData (e.SortExpression);
		}
	}
}
