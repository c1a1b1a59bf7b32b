/*
 * Shows five ways to feed a DropDownList: a live SqlDataReader, an ArrayList of strings, a
 * DataView over a hand-built DataTable, a DataSet with DataMember, and a DataTable taken from that
 * DataSet. All data comes from the same id/item query, and three of the lists then gain an extra
 * entry at the start, the end or the third place. Binding runs only on the first request;
 * DropDownList1_SelectedIndexChanged later marks the chosen entry of the first list with a
 * "[SELECTED] " prefix.
 */
namespace Chapter19.Ex03
{
	using System;
	using System.Collections;
	using System.Data;
	using System.Data.SqlClient;
	using System.Configuration;
	using System.ComponentModel;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		Chap19_Ex03에 대한 요약 설명입니다.
	/// </summary>
	public class Chap19_Ex03 : System.Web.UI.Page 
	{
		protected System.Web.UI.WebControls.DropDownList DropDownList1;
		protected System.Web.UI.WebControls.DropDownList DropDownList2;
		protected System.Web.UI.WebControls.DropDownList DropDownList3;
		protected System.Web.UI.WebControls.DropDownList DropDownList4;
		protected System.Web.UI.WebControls.DropDownList DropDownList5;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// A postback skips binding, so the extra entries and the user's choice are not
			// replaced by a fresh bind.
			if( !IsPostBack )
			{
				SqlDataReader reader = GetDataReader();
				DropDownList1.DataSource = reader;
				DropDownList1.DataTextField = "item";
				DropDownList1.DataValueField = "id";
				DropDownList1.DataBind();
				// Closing the reader right after binding also closes its connection, through
				// CloseConnection.
				reader.Close();

				ListItem li = new ListItem("***** 목록의 처음으로 삽입 *****", "0");
				// Inserted after DataBind because binding replaces the items; the header lands at
				// index 0 with value "0".
				DropDownList1.Items.Insert(0, li);

				// With no text or value field set, each string serves as both the text and the
				// value of its entry.
				DropDownList2.DataSource = GetArrayList();
				DropDownList2.DataBind();	
		
				li = new ListItem("***** 목록의 마지막으로 추가 *****", "100");
				DropDownList2.Items.Add(li);

				DropDownList3.DataSource = GetDataView();
				DropDownList3.DataTextField = "ItemField";
				DropDownList3.DataValueField = "IdField";
				DropDownList3.DataBind();

				li = new ListItem("***** 목록의 새번째로 삽입 *****", "30");
				// Index 2 puts the entry third; the list needs at least two bound rows, or Insert
				// throws.
				DropDownList3.Items.Insert(2, li);

				DataSet ds = GetDataSet();
				DropDownList4.DataSource = ds;
				DropDownList4.DataTextField = "item";
				DropDownList4.DataValueField = "id";
				// DataMember names the table GetDataSet filled; DropDownList5 below binds that
				// same table directly, so both lists show the same rows from one query.
				DropDownList4.DataMember = "DataPresentation1";
				DropDownList4.DataBind();	

				DropDownList5.DataSource = ds.Tables["DataPresentation1"];
				DropDownList5.DataTextField = "item";
				DropDownList5.DataValueField = "id";
				DropDownList5.DataBind();	
			}
		}

		private SqlDataReader GetDataReader()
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

		private ICollection GetArrayList()
		{
			ArrayList returnValue = new ArrayList();
			SqlDataReader dr = GetDataReader();
			while (dr.Read())
			{
				// Only item is kept, so DropDownList2 values are item texts rather than ids.
				returnValue.Add(dr["item"]);
			}
			dr.Close();

			return returnValue;
		}

		private ICollection GetDataView()
		{
			DataTable dt = new DataTable();
			DataRow dr;
			SqlDataReader reader = GetDataReader();			
			// These column names differ from the query's, which is why DropDownList3 uses IdField
			// and ItemField as its field names.
			dt.Columns.Add(new DataColumn("IdField", typeof(int)));
			dt.Columns.Add(new DataColumn("ItemField", typeof(string)));

			while (reader.Read())
			{
				dr = dt.NewRow();
				dr[0] = reader["id"];
				dr[1] = reader["item"];
				dt.Rows.Add(dr);
			}
			reader.Close();

			return dt.DefaultView;
		}


		public DataSet GetDataSet()
		{
			string connectionString = ConfigurationSettings.AppSettings["SqlConnectionString"];
			SqlConnection myConnection = new SqlConnection(connectionString);

			SqlDataAdapter myCommand = 
				new SqlDataAdapter("select id, item from tbDataPresentation1", myConnection);

			DataSet ds = new DataSet();
			// Fill opens the connection itself when it is closed and closes it again afterwards,
			// so no Open or Close is needed here.
			myCommand.Fill(ds, "DataPresentation1");
			return ds;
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
			this.DropDownList1.SelectedIndexChanged += new System.EventHandler(this.DropDownList1_SelectedIndexChanged);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Example: if "[SELECTED] Apple" is shown and "Pear" is chosen, the loop turns it back to
		/// "Apple", the response writes "Pear" and its value, and the entry then reads "[SELECTED]
		/// Pear".
		/// </summary>
		private void DropDownList1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// 이전에 [SELECTED]가 선행 추가되었다면 삭제하도록 한다.
			string selected = "[SELECTED] ";
			foreach (ListItem li in DropDownList1.Items)
			{
				if (li.Text.StartsWith(selected))
				{
					li.Text = li.Text.Substring(selected.Length);
				}
			}
			// 선택된 아이템의 텍스트 앞에 [SELECTED]를 추가하도록 한다.
			int ix = DropDownList1.SelectedIndex;
			DropDownList1.SelectedIndex = ix; // 리스트에서 선택된 아이템을 갱신한다.
			ListItem li1 = DropDownList1.Items[ix];
			Response.Write("선택된 아이템 : " + li1.Text + "<br>");
			Response.Write("선택된 아이템의 값 : " + li1.Value + "<br>");
			// The prefix is added after Response.Write, so the written text never includes it.
			li1.Text = selected + li1.Text;
		}
	}
}
