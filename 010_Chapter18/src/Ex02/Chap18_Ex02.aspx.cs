/*
 * Compares the schema a DataTable gets from Fill with and without key information. Both buttons
 * run the same SELECT into a table named "Parent" and pass the result to DisplaySchema, which
 * writes the primary key and each column's properties straight into the response. The two loads
 * differ only in the adapter's MissingSchemaAction. The no-schema button then sets the key, null
 * rule, auto-increment and length by hand on the filled table and prints the schema a second time,
 * so both routes can be compared.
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

namespace Chapter18.Ex02
{
	public class Chap18_Ex02 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button btnWithSchema;
		protected System.Web.UI.WebControls.Button btnNonSchema;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
		}

		/// <summary>
		/// Expects a table named "Parent"; an empty PrimaryKey array writes no key lines, and
		/// MaxLength shows -1 for any column whose length was never set.
		/// </summary>
		private void DisplaySchema(DataSet ds)
		{
			foreach (DataColumn dc in ds.Tables["Parent"].PrimaryKey)
				Response.Write("PrimaryKey = " + dc.ColumnName + "<br>");

			foreach (DataColumn dc in ds.Tables["Parent"].Columns) 
			{
				Response.Write("<br>");
				Response.Write("ColumnName = " + dc.ColumnName + "<br>");
				Response.Write("DataType = " + dc.DataType + "<br>");				
				Response.Write("MaxLength = " + dc.MaxLength + "<br>");
				Response.Write("AutoIncrement = " + dc.AutoIncrement + "<br>");
				Response.Write("AutoIncrementStep = " + dc.AutoIncrementStep + "<br>");
				Response.Write("AllowDBNull = " + dc.AllowDBNull + "<br>");
				Response.Write("Unique = " + dc.Unique + "<br>");
			}
		}

		private DataSet GetDataSetWithSchema()
		{
			String connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];

			SqlConnection conn = new SqlConnection(connStr);
			SqlDataAdapter da = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_PARENT", conn);		
			DataSet ds = new DataSet();

			// AddWithKey makes Fill also load the primary key and column details such as
			// AllowDBNull, AutoIncrement and MaxLength from the database, so DisplaySchema has
			// them to show.
			da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			da.Fill(ds, "Parent");

			return ds;
		}

		private DataSet GetDataSetNonSchema()
		{
			String connStr = ConfigurationSettings.AppSettings["SqlConnectionString"];

			SqlConnection conn = new SqlConnection(connStr);
			SqlDataAdapter da = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_PARENT", conn);		
			DataSet ds = new DataSet();
			da.Fill(ds, "Parent");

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
			this.btnWithSchema.Click += new System.EventHandler(this.btnWithSchema_Click);
			this.btnNonSchema.Click += new System.EventHandler(this.btnNonSchema_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void btnWithSchema_Click(object sender, System.EventArgs e)
		{
			DataSet ds = GetDataSetWithSchema();
			Response.Write("데이터베이스 스키마 사용 :<br><br>");
			DisplaySchema(ds);
		}

		private void btnNonSchema_Click(object sender, System.EventArgs e)
		{
			DataSet ds = GetDataSetNonSchema();
			Response.Write("데이터베이스 스키마 사용 않함 :<br>");
			DisplaySchema(ds);

			DataColumn[] key = new DataColumn[1];
			DataColumnCollection dcc = ds.Tables["Parent"].Columns;
			DataTable dt = ds.Tables["Parent"];

			key[0] = dcc["id"];
			// Assigning the key throws if the filled rows hold duplicate or null ids; on success
			// it also marks the column unique and non-null.
			dt.PrimaryKey = key;

			dcc["id"].AllowDBNull = false;
			dcc["id"].AutoIncrement = true;
			dcc["id"].AutoIncrementStep = 1;
			dcc["stringValue"].MaxLength = 50;

			Response.Write("<hr>");
			Response.Write("<br>속성을 이용해 스키마 설정 후 :<br><br>");
			DisplaySchema(ds);
		}
	}
}
