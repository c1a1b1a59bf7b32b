/*
 * Binds a ListBox and a CheckBoxList to tbDataPresentation1 and restores which of their entries
 * are selected from tbDataPresentation1_Selected, where each row pairs a controlName with an
 * itemId. PARAM_LISTBOX and PARAM_CHECKBOXLIST are the controlName keys that keep the two
 * controls' rows apart. On the first request Page_Load binds each control and then reselects its
 * stored entries; Button1_Click later replaces each control's stored rows with its current
 * selection. Each data method opens its own connection: readers close theirs through
 * CloseConnection, and the delete and insert methods close theirs after one ExecuteNonQuery.
 */
namespace Chapter19.Ex04
{
	using System;
	using System.Configuration;
	using System.Data;
	using System.Data.SqlClient;
	using System.ComponentModel;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		Chap19_Ex04에 대한 요약 설명입니다.
	/// </summary>
	public class Chap19_Ex04 : System.Web.UI.Page 
	{
		/// <summary>
		/// Stored as controlName in the selection table; if a value changes, rows saved under the
		/// old one are no longer read back.
		/// </summary>
		private const string PARAM_LISTBOX = "ListBox";
		private const string PARAM_CHECKBOXLIST = "CheckBoxList";
		
		protected System.Web.UI.WebControls.ListBox ListBox1;
		protected System.Web.UI.WebControls.CheckBoxList CheckBoxList1;
		protected System.Web.UI.WebControls.Button Button1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Only the first request binds and reselects; on a postback the controls keep the
			// user's posted selection, which Button1_Click then saves.
			if( !IsPostBack )
			{
				SqlDataReader items = GetData();
				ListBox1.DataSource = items;
				ListBox1.DataTextField = "item";
				ListBox1.DataValueField = "id";
				ListBox1.DataBind();
				// Closed before GetDataSelected opens a second reader, so the two readers do not
				// hold connections at the same time.
				items.Close();

				// 데이터베이스의 데이터로부터 ListBox에 대한 아이템의 선택 상태를 설정한다.
				SqlDataReader dr = GetDataSelected(PARAM_LISTBOX);
				try
				{
					while( dr.Read() )
					{
						// FindByValue compares the stored itemId with the bound id values as
						// strings; a stored id with no matching entry gives null.
						ListItem li = ListBox1.Items.FindByValue(dr["itemId"].ToString());

						// An unmatched row stops the page with an exception instead of being
						// skipped; the finally block still closes the reader and its connection.
						if( li == null )
							throw new Exception("테이터베이스의 선택 정보에 오류가 있습니다.");

						li.Selected = true;
					}
				}
				finally
				{
					dr.Close();
				}


				// A new reader is needed because the first one was read to the end and closed.
				items = GetData();
				CheckBoxList1.DataSource = items;
				CheckBoxList1.DataTextField = "item";
				CheckBoxList1.DataValueField = "id";
				CheckBoxList1.DataBind();
				items.Close();

				// 데이터베이스의 데이터로부터 CheckBoxList에 대한 아이템의 선택 상태를 설정한다.
				dr = GetDataSelected(PARAM_CHECKBOXLIST);
				try
				{
					while( dr.Read() )
					{
						ListItem li = CheckBoxList1.Items.FindByValue(dr["itemId"].ToString());

						if( li == null )
							throw new Exception("테이터베이스의 선택 정보에 오류가 있습니다.");

						li.Selected = true;
					}
				}
				finally
				{
					dr.Close();
				}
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

		private SqlDataReader GetDataSelected(string param)
		{
			string connectionString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string commandText = "select controlName, itemId from tbDataPresentation1_Selected " +
				"where controlName=@controlName";

			SqlConnection myConnection = new SqlConnection(connectionString);
			SqlCommand myCommand = new SqlCommand(commandText, myConnection);
			// The control name is passed as a parameter, not written into the SQL text.
			myCommand.Parameters.Add(new SqlParameter("@controlName", param));
			myConnection.Open();
			SqlDataReader returnValue = null;
			returnValue = myCommand.ExecuteReader(CommandBehavior.CloseConnection);

			return returnValue;
		}

		private void DeleteByControlName(string contralName)
		{
			string connectionString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string commandText = "delete from tbDataPresentation1_Selected " +
				"where controlName=@controlName";

			SqlConnection myConnection = new SqlConnection(connectionString);
			SqlCommand myCommand = new SqlCommand(commandText, myConnection);
			myCommand.Parameters.Add(new SqlParameter("@controlName", contralName));
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
		}

		private void InsertSelectedItem(string controlName, string itemId)
		{
			string connectionString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			string commandText = "insert into tbDataPresentation1_Selected (controlName, itemId) values (" 
				+ "@controlName, @itemId)";
			
			SqlConnection myConnection = new SqlConnection(connectionString);
			SqlCommand myCommand = new SqlCommand(commandText, myConnection);
			myCommand.Parameters.Add(new SqlParameter("@controlName", controlName));
			myCommand.Parameters.Add(new SqlParameter("@itemId", itemId));
			myConnection.Open();
			myCommand.ExecuteNonQuery();
			myConnection.Close();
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
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void Button1_Click(object sender, System.EventArgs e)
		{
			// 기존에 저장된 모든 선택정보를 삭제한다.
			Response.Write("ListBox1의 선택된 아이템 :<br>");
			// Deleting first means the inserts below leave just the current selection, not a union
			// with older saves. Example: if ids 1 and 3 were stored and the user now selects only
			// 2, the ListBox rows end as just 2.
			DeleteByControlName(PARAM_LISTBOX);
			
			// 현재 선택한 아이템의 선택정보를 저장한다.
			foreach( ListItem li in ListBox1.Items )
			{
				if( li.Selected )
				{
					// One insert, on its own connection, per selected entry; when nothing is
					// selected no row is written, so an empty selection is stored as no rows.
					InsertSelectedItem(PARAM_LISTBOX, li.Value);
					Response.Write("Text=" + li.Text + ", Value=" + li.Value + "<br>");
				}
			}

			// 기존에 저장된 모든 선택정보를 삭제한다.
			Response.Write("<br>CheckBoxList1의 선택된 아이템 :<br>");
			// The same replace step for the CheckBoxList; the ListBox delete above left these rows
			// alone because their controlName differs.
			DeleteByControlName(PARAM_CHECKBOXLIST);
			
			// 현재 선택한 아이템의 선택정보를 저장한다.
			foreach( ListItem li in CheckBoxList1.Items )
			{
				if( li.Selected )
				{
					InsertSelectedItem(PARAM_CHECKBOXLIST, li.Value);
					Response.Write("Text=" + li.Text + ", Value=" + li.Value + "<br>");
				}
			}
		}
	}
}
