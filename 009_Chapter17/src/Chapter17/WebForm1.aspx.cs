using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;


namespace Chapter17
{
	/// <summary>
	/// Summary description for WebForm1.
	/// </summary>
	public class WebForm1 : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			SqlConnection oConn = new SqlConnection(ConfigurationSettings.AppSettings["SqlConnectionString"]);
			// We'll build the insert, update and delete command for this table.
			SqlDataAdapter da = new SqlDataAdapter("SELECT * FROM tbADO_TUT_3_PARENT", oConn);
			// The builder takes its text from the adapter's SELECT, so that query must return a
			// primary key or unique column, or the update and delete calls throw.
			SqlCommandBuilder cb = new SqlCommandBuilder(da);
			SqlCommand cmd;

			// This first call reads the table schema from the database; the later calls reuse it.
			cmd = cb.GetInsertCommand();
			Response.Write("<h3>InsertCommand</h3>");
			DisplayCommandDetail(cmd);

			cmd = cb.GetUpdateCommand();
			Response.Write("<h3>UpdateCommand</h3>");
			DisplayCommandDetail(cmd);

			cmd = cb.GetDeleteCommand();
			Response.Write("<h3>DeleteCommand</h3>");
			DisplayCommandDetail(cmd);
		}

		private void DisplayCommandDetail(SqlCommand cmd)
		{
			// Non-breaking spaces, because plain spaces would collapse in the browser.
			const string strTab = "&nbsp;&nbsp;&nbsp;&nbsp;";

			Response.Write("CommandText : " + cmd.CommandText + "<br>");
			Response.Write("CommandType : " + cmd.CommandType + "<br>");
			Response.Write("Parameters : <br>");
			// SourceColumn ties each parameter to the data column that supplies its value.
			foreach(SqlParameter oParam in cmd.Parameters)
			{
				Response.Write(strTab + "ParameterName : " + oParam.ParameterName + "<br>");
				Response.Write(strTab + "SourceColumn : " + oParam.SourceColumn + "<br>");
				Response.Write(strTab + "DbType : " + oParam.DbType + "<br>");
			}
			Response.Write("<br>");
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
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
