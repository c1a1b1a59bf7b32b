/*
 * Binds a Repeater to the id and item columns of tbDataPresentation1 on every request. GetData
 * returns an open reader whose connection closes with it, and Page_Load disposes that reader in a
 * using block once binding ends.
 */
namespace Chapter19.Ex05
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
	///		Chap19_Ex05에 대한 요약 설명입니다.
	/// </summary>
	public class Chap19_Ex05 : System.Web.UI.Page 
	{
		protected System.Web.UI.WebControls.HyperLink hyplnkId;
		protected System.Web.UI.WebControls.Repeater Repeater1;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Disposing the reader at the end of the using block also closes its connection,
			// because GetData asked for CloseConnection, and this happens even if DataBind throws.
			using (SqlDataReader reader = GetData())
			{
				Repeater1.DataSource = reader;
				Repeater1.DataBind();
			}
		}

		private SqlDataReader GetData()
		{
			string connectionString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string commandText = "select id, item from tbDataPresentation1";

			SqlConnection myConnection = new SqlConnection(connectionString);
			SqlCommand myCommand = new SqlCommand(commandText, myConnection);
			myConnection.Open();
			SqlDataReader returnValue = null;
			returnValue = myCommand.ExecuteReader(CommandBehavior.CloseConnection);

			return returnValue;
		}
		
		#region Web Form Designer generated code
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
