/*
 * Shows every row of tbDataPresentation2 in DataGrid1 and lets the user edit, update, delete,
 * cancel or select a row, writing changes straight to SQL Server. Each command handler first
 * changes the grid's state (EditItemIndex or the selected row), then calls BindData to read the
 * whole table again through GetData. The grid is bound only on first load or after a command, so
 * other postbacks show rows restored from view state.
 */
namespace Chapter20.Ex02
{
	using System;
	using System.Data;
	using System.Drawing;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Data.SqlClient;
	using System.Configuration;

	public class Chap20_Ex02 : System.Web.UI.Page
	{
        protected System.Web.UI.WebControls.DataGrid DataGrid1;

        private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack) 
				BindData ();
		}

		private void BindData ()
		{
			// GetData opens its reader with CommandBehavior.CloseConnection, so disposing it at
			// the end of this block also closes GetData's connection; the grid must copy the rows
			// before the block ends.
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

		private void DeleteData (string id)
		{
			// Database로 Update, Delete, Insert을 실행합니다.
			// 하기 예제에서는 Delete작업에 대한 실행입니다.
			
			string sqlConnectString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sqlCommand = "delete from tbDataPresentation2 where id=@id";
			
			SqlConnection sqlConnection = new SqlConnection (sqlConnectString);
			SqlCommand sqlCommand1 = new SqlCommand (sqlCommand, sqlConnection);
			// The id is the text of a DataKeys entry; the Int parameter converts it to an integer
			// when the command runs.
			sqlCommand1.Parameters.Add("@id", SqlDbType.Int).Value = id;
			
			sqlConnection.Open ();
			sqlCommand1.ExecuteNonQuery ();
			sqlConnection.Close ();
		}

		private void UpdateData (string id, string title, string author, string price, string page, DateTime publishDate, string description)
		{
			// Database로 Update, Delete, Insert을 실행합니다.
			// 하기 예제에서는 Update작업에 대한 실행입니다.

			string sqlConnectString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string sqlCommand = "update tbDataPresentation2 set title=@title, author=@author, price=@price, page=@page, publishDate=@publishDate, description=@description where id=@id";

			SqlConnection sqlConnection = new SqlConnection (sqlConnectString);
			SqlCommand sqlCommand1 = new SqlCommand (sqlCommand, sqlConnection);

			// Price and page are passed as text into Money and Int parameters and are converted
			// when the command executes; title and author are declared with sizes 50 and 20.
			sqlCommand1.Parameters.Add("@id", SqlDbType.Int).Value = id;
			sqlCommand1.Parameters.Add("@title", SqlDbType.VarChar, 50).Value = title;
			sqlCommand1.Parameters.Add("@author", SqlDbType.VarChar, 20).Value = author;
			sqlCommand1.Parameters.Add("@price", SqlDbType.Money).Value = price;
			sqlCommand1.Parameters.Add("@page", SqlDbType.Int).Value = page;
			sqlCommand1.Parameters.Add("@publishDate", SqlDbType.DateTime).Value = publishDate;
			sqlCommand1.Parameters.Add("@description", SqlDbType.Text).Value = description;
			sqlConnection.Open ();
			sqlCommand1.ExecuteNonQuery ();
			sqlConnection.Close ();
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
			this.DataGrid1.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_CancelCommand);
			this.DataGrid1.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_EditCommand);
			this.DataGrid1.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_UpdateCommand);
			this.DataGrid1.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DataGrid1_DeleteCommand);
			this.DataGrid1.SelectedIndexChanged += new System.EventHandler(this.DataGrid1_SelectedIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		// DataGrid의 Edit버튼 선택시 호출되는 Event Handler입니다.
		private void DataGrid1_EditCommand(object source, DataGridCommandEventArgs e)
		{   
			DataGrid1.EditItemIndex = e.Item.ItemIndex;
			BindData ();
		}

		// DataGrid의 Delete버튼 선택시 호출되는 Event Handler입니다.
		private void DataGrid1_DeleteCommand (object source, DataGridCommandEventArgs e)
		{
			// DataKeys holds each row's key value by item index, so the row is identified without
			// reading any cell.
			string id = DataGrid1.DataKeys[e.Item.ItemIndex].ToString();
			DeleteData (id);
			// After a delete the rows below shift up, so an edit index left set could point at a
			// different record; clearing it before rebinding avoids that.
			DataGrid1.EditItemIndex = -1;
			BindData();
		}

		// DataGrid의 Update버튼 선택시 호출되는 Event Handler입니다.
		private void DataGrid1_UpdateCommand (object source, DataGridCommandEventArgs e)
		{
			string id = DataGrid1.DataKeys[e.Item.ItemIndex].ToString();
			// Column 3 is read as the first control in its cell, which is the TextBox an edit-mode
			// bound column renders. The other fields are found by ID inside cell 4's edit
			// template, so a change to either column layout breaks these casts.
			TextBox txtTitle = (TextBox)e.Item.Cells[3].Controls[0];
			TextBox txtAuthor = (TextBox)e.Item.Cells[4].FindControl("txtAuthor");
			TextBox txtPrice = (TextBox)e.Item.Cells[4].FindControl("txtPrice");
			TextBox txtPage = (TextBox)e.Item.Cells[4].FindControl("txtPage");
			Calendar calPublish = (Calendar)e.Item.Cells[4].FindControl("calPublishDate");
			TextBox txtDescription = (TextBox)e.Item.Cells[4].FindControl("txtDescription");

			UpdateData (id, txtTitle.Text, txtAuthor.Text, txtPrice.Text, txtPage.Text, calPublish.SelectedDate, txtDescription.Text);

			DataGrid1.EditItemIndex = -1;
			BindData();

		}

		// DataGrid의 Cancel버튼 선택시 호출되는 Event Handler입니다.
		private void DataGrid1_CancelCommand (object source, DataGridCommandEventArgs e)
		{
			DataGrid1.EditItemIndex = -1;
			BindData();
		}

		// DataGrid의 ItemCommand Event Handler입니다.
		// DataGrid.EditItemTemplate으로 정의되지 않은 버튼에 대한 Event를 일괄 처리합니다.
		private void DataGrid1_ItemCommand (object source, DataGridCommandEventArgs e) 
		{
			// The grid raises ItemCommand before the specific Edit, Delete, Update, Cancel or
			// Select event, so these messages are written ahead of those handlers. The number is
			// 1-based: ItemIndex 2 prints 3.
			int itemNo = e.Item.ItemIndex + 1;
			switch(e.CommandName) 
			{             
				case "UserDefine":              
					Response.Write(itemNo + "번째 항목의 'Any' 버튼 선택!<br>");
					break;
				case "Delete":              
					Response.Write(itemNo + "번째 항목의 '삭제' 버튼 선택!<br>");
					break;
				case "Edit":             
					Response.Write(itemNo + "번째 항목의 '편집' 버튼 선택!<br>");
					break;
				case "Update":               
					Response.Write(itemNo + "번째 항목의 '저장' 버튼 선택!<br>");
					break;
				case "Cancel":                
					Response.Write(itemNo + "번째 항목의 '취소' 버튼 선택!<br>");
					break;
				case "Select": 
					Response.Write(itemNo + "번째 항목의 '선택' 버튼 선택!<br>");
					break;
			}
		}

		private void DataGrid1_SelectedIndexChanged (object sender, EventArgs e)
		{
			// DataGrid의 Select버튼을 선택하면 해당 줄에 대한 BackColor를 CadetBlue로 설정합니다.
			// Select버튼에 의해서 SelectedIndex 및 Display를 변경하는 작업은 이미 DataGrid.Select에 의해서 정의되어 있으므로 BindData()를 호출합니다.
			BindData();
			// BindData recreates Items, so the back color is set afterwards; a color set before
			// the rebind would be lost with the old rows.
			DataGrid sourceGrid = (DataGrid)sender;
			sourceGrid.Items[sourceGrid.SelectedIndex].BackColor = Color.CadetBlue;
		}
	}
}
