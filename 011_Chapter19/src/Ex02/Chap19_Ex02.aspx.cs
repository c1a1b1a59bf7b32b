/*
 * Fills eight list, grid and template controls with the id and item columns of tbDataPresentation1
 * on every request, including postbacks. Page_Load asks GetData for a new reader for each control,
 * since a SqlDataReader moves forward only and is spent after one bind. GetData opens its
 * connection with CloseConnection, so the connection's lifetime follows the reader it returns.
 */
namespace Chapter19.Ex02
{
	using System;
	using System.Configuration;
	using System.ComponentModel;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data;
	using System.Data.SqlClient;

	/// <summary>
	///		Chap19_Ex02에 대한 요약 설명입니다.
	/// </summary>
	public class Chap19_Ex02 : System.Web.UI.Page 
	{
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.WebControls.ListBox ListBox1;
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.CheckBoxList CheckBoxList1;
		protected System.Web.UI.WebControls.DataGrid DataGrid1;
		protected System.Web.UI.WebControls.DataList DataList1;
		protected System.Web.UI.HtmlControls.HtmlSelect htmlSelect1;
		protected System.Web.UI.WebControls.Repeater Repeater1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// For the list controls, DataTextField picks the shown column and DataValueField the
			// submitted value, so each entry shows item and carries id.
			DropDownList1.DataSource = GetData();
			DropDownList1.DataTextField = "item";
			DropDownList1.DataValueField = "id";
			DropDownList1.DataBind();

			ListBox1.DataSource = GetData();
			ListBox1.DataTextField = "item";
			ListBox1.DataValueField = "id";
			ListBox1.DataBind();

			CheckBoxList1.DataSource = GetData();
			CheckBoxList1.DataTextField = "item";
			CheckBoxList1.DataValueField = "id";
			CheckBoxList1.DataBind();

			RadioButtonList1.DataSource = GetData();
			RadioButtonList1.DataTextField = "item";
			RadioButtonList1.DataValueField = "id";
			RadioButtonList1.DataBind();

			// DataGrid, DataList and Repeater take no text or value field, so only the source is
			// set before binding.
			DataGrid1.DataSource = GetData();
			DataGrid1.DataBind();

			DataList1.DataSource = GetData();
			DataList1.DataBind();

			Repeater1.DataSource = GetData();
			Repeater1.DataBind();

			// HtmlSelect binds like the WebControls lists, using the same two field names.
			htmlSelect1.DataSource = GetData();
			htmlSelect1.DataTextField = "item";
			htmlSelect1.DataValueField = "id";
			htmlSelect1.DataBind();
		}

		private SqlDataReader GetData()
		{
			string connectionString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string commandText = "select id, item from tbDataPresentation1";

			SqlConnection myConnection = new SqlConnection(connectionString);
			SqlCommand myCommand = new SqlCommand(commandText, myConnection);
			myConnection.Open();
			SqlDataReader returnValue = null;
			// CloseConnection makes closing the reader close myConnection too; this method does
			// not close it, so that is left to whoever holds the reader.
			returnValue = myCommand.ExecuteReader(CommandBehavior.CloseConnection);

			return returnValue;
		}
	
		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent runs before base.OnInit so Page_Load is attached to Load before the
		/// page raises it.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form Designer에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		디자이너 지원에 필요한 메소드입니다.
		///		이 메소드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}
}
