/*
 * Shows the same parent table through two data providers: each button reads its own connection
 * string from appSettings, has DB run one fixed SELECT through either SqlClient or OleDb, and
 * binds the first table of the returned DataSet to DataGrid1. DB holds no state, so a new instance
 * per click is enough, and each adapter's Fill opens and closes its connection itself.
 */
using System;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Configuration;

namespace Chapter18.Ex01
{
	public class Chap18_Ex01 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.Button btnEx01;
		protected System.Web.UI.WebControls.Button btnEx02;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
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
			this.btnEx01.Click += new System.EventHandler(this.btnEx01_Click);
			this.btnEx02.Click += new System.EventHandler(this.btnEx02_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void btnEx01_Click(object sender, System.EventArgs e)
		{
			DB db = new DB();
			string connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];
			DataSet ds = db.SqlServerProb(connStr);

			// Tables[0] is the "Parent" table, the only table Fill adds to the new DataSet.
			DataGrid1.DataSource = ds.Tables[0].DefaultView;
			DataGrid1.DataBind();
		}

		private void btnEx02_Click(object sender, System.EventArgs e)
		{
			DB db = new DB();
			string connStr = ConfigurationSettings.AppSettings["OleDbConnectionString"];
			DataSet ds = db.OleDbProb(connStr);

			DataGrid1.DataSource = ds.Tables[0].DefaultView;
			DataGrid1.DataBind();
		}

	}


	public class DB
	{
		/// <summary>
		/// Returns a new DataSet with one table named "Parent" holding every row and column of the
		/// query; OleDbProb does the same through the OLE DB provider, so its connection string
		/// must name a provider.
		/// </summary>
		public DataSet SqlServerProb(string connStr)
		{
			SqlConnection conn = new SqlConnection(connStr);
			SqlDataAdapter da = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_PARENT", conn);
			DataSet ds = new DataSet();
			da.Fill(ds, "Parent");

			return ds;
		}

		public DataSet OleDbProb(string connStr)
		{
			OleDbConnection conn = new OleDbConnection(connStr);
			OleDbDataAdapter da = new OleDbDataAdapter("SELECT * FROM tbADO_TUT_3_PARENT", conn);
			DataSet ds = new DataSet();
			da.Fill(ds, "Parent");

			return ds;
		}
	}
}
