/*
 * Lists, adds, edits and deletes the signed-in user's address-book entries in a paged `DataGrid`.
 * Every handler that changes data calls `WebmailDB` and then `BindData`. `BindData` reloads the
 * user's whole address book in the order chosen in the sort drop-down and copies only the current
 * page's rows into a new table. Selecting a row either starts editing or deletes it, depending on
 * the action radio list. While the edit row binds, its text boxes are filled from the database,
 * and Update or Cancel then clear the edit and selection indexes.
 */
using System;
using System.Collections;
using System.Data;
using System.Security.Principal;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace PelvoRa.WebMail
{
	/// <summary>
	///		AddressBookManage에 대한 요약 설명입니다.
	/// </summary>
	public abstract class AddressBookManage : PelvoRa.PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.DataGrid datgrdAddressBook;
		protected System.Web.UI.WebControls.TextBox txtName;
		protected System.Web.UI.WebControls.TextBox txtEmail;
		protected System.Web.UI.WebControls.TextBox txtPhone;
		protected System.Web.UI.WebControls.TextBox txtFriendUserID;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstSelectAction;
		protected System.Web.UI.WebControls.TextBox Textbox3;
		protected System.Web.UI.WebControls.TextBox Textbox4;
		protected System.Web.UI.WebControls.DropDownList drpdnlstSortMethod;
		protected System.Web.UI.WebControls.Button btnAddAddress;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// This runs only on the first request, so values a user types stay in view state
			// across postbacks. The name and email boxes can be prefilled from the query string,
			// and the email loses any `<` or `>`, so a value written as `Name <address>` arrives
			// without its angle brackets.
			if(!Page.IsPostBack)
			{
				drpdnlstSortMethod.SelectedIndex = 0;
				BindData();
				txtName.Text = MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["name"],"");
				txtEmail.Text = MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["email"],"").Replace("<","").Replace(">","");
			}
		}

		/// <summary>
		/// 데이터소스를 데이터그리드에바인드하는 함수
		/// </summary>
		private void BindData()
		{
			// Called after every change and page move, so the grid always shows freshly read data
			// rather than view-state rows.
			datgrdAddressBook.DataSource = CreateDataSource();
			datgrdAddressBook.DataBind();
		}
		/// <summary>
		/// 데이터소스를 생성하는 함수. 데이터그리드의 CurrentPageIndex를 통해
		/// 해당되는 페이지의 레코드번호의 처음번째와 끝번째를 구하여 그 범위의 레코드만 담음으로서 커스텀페이징한다.
		/// </summary>
		/// <returns>생성된 데이터소스</returns>
		private ICollection CreateDataSource()
		{
			// Data Table을 지금부터 사용 하나 만든다.
			DataTable dt			= new DataTable();
			// Rows below are filled by position, `dr[0]` to `dr[5]`, so the order of these columns
			// must match those indexes.
			dt.Columns.Add(new DataColumn("ID",typeof(int)));
			dt.Columns.Add(new DataColumn("Name",typeof(string)));
			dt.Columns.Add(new DataColumn("FriendUserID",typeof(string)));
			dt.Columns.Add(new DataColumn("Email",typeof(string)));
			dt.Columns.Add(new DataColumn("EmailLink",typeof(string)));
			dt.Columns.Add(new DataColumn("Phone",typeof(string)));
			
			DataRow dr;

			// The selected item's value, not its text, is handed to `GetUserAddressBook` as the
			// sort choice.
			string drpSelectedIndex = drpdnlstSortMethod.SelectedItem.Value;

			PelvoRa.Components.WebmailDB webmailDB = new PelvoRa.Components.WebmailDB();
			DataSet set											= webmailDB.GetUserAddressBook(Context.User.Identity.Name,drpSelectedIndex);
			DataRowCollection rows								= set.Tables[0].Rows;
			int rowsCount										= rows.Count;
			int pageSize											= datgrdAddressBook.PageSize;
			int curPageIdx										= datgrdAddressBook.CurrentPageIndex;
			// Steps the page index back while the page's first record would lie past the end. For
			// example, with page size 10, 20 rows and index 2, 20>=20 gives index 1, then 10<20
			// stops. With no rows, 0>=0 gives -1, and the next line lifts it back to 0.
			for(;(pageSize*curPageIdx)>=rowsCount;curPageIdx--);
			if(curPageIdx<0) curPageIdx						= 0;
			datgrdAddressBook.CurrentPageIndex				= curPageIdx;
			// Giving the grid the full row count lets its pager cover all entries, even though
			// only one page of rows is supplied as the data source.
			datgrdAddressBook.VirtualItemCount				= rowsCount;
			int startRecduNo									= curPageIdx * pageSize;
			// The end is capped at the row count. With 25 rows, page size 10 and page 2, start is
			// 20 and end is min(30,25)=25, so 5 rows are copied.
			int endRecduNo									= (startRecduNo+pageSize)<=rowsCount?(startRecduNo+pageSize):rowsCount;
			for(int i =startRecduNo;i<endRecduNo;i++)
			{
				dr												= dt.NewRow();
				string userEmail								= rows[i]["Email"].ToString();
				dr[0]											= rows[i]["ID"].ToString();
				dr[1]											= rows[i]["Name"].ToString();
				dr[2]											= rows[i]["FriendUserID"].ToString();
				dr[3]											= userEmail;
				// The link opens the mail-writing page in send mode with a To value of `name
				// <email>`. It is URL-encoded so the spaces and angle brackets survive in the
				// query string.
				dr[4]											= GetLink("메일쓰기")+"&mode=send&to="+Server.UrlEncode(dr[1].ToString()+" <"+userEmail+">");
				dr[5]											= rows[i]["Phone"].ToString();
				dt.Rows.Add(dr);
			}
			DataView dv											= new DataView(dt);
			return dv;
		}

		#region 웹 폼 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.datgrdAddressBook.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.datgrdAddressBook_PageIndexChanged);
			this.datgrdAddressBook.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdAddressBook_CancelCommand);
			this.datgrdAddressBook.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdAddressBook_UpdateCommand);
			this.datgrdAddressBook.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.datgrdAddressBook_ItemDataBound);
			this.datgrdAddressBook.SelectedIndexChanged += new System.EventHandler(this.datgrdAddressBook_SelectedIndexChanged);
			this.drpdnlstSortMethod.SelectedIndexChanged += new System.EventHandler(this.drpdnlstSortMethod_SelectedIndexChanged);
			this.btnAddAddress.Click += new System.EventHandler(this.btnAddAddress_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// The new index is stored before rebinding, and `BindData` may pull it back if it is past
		/// the last page.
		/// </summary>
		private void datgrdAddressBook_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			((DataGrid)source).CurrentPageIndex = e.NewPageIndex;
			BindData();
		}

		/// <summary>
		/// The entry is saved from the four boxes, the grid is rebound so it appears, and the boxes
		/// are cleared for the next entry. The arguments go in the order name, email, friend ID,
		/// phone.
		/// </summary>
		private void btnAddAddress_Click(object sender, System.EventArgs e)
		{
			PelvoRa.Components.WebmailDB webmailDB = new PelvoRa.Components.WebmailDB();
			webmailDB.AddAddressBook(Context.User.Identity.Name,txtName.Text,txtEmail.Text,txtFriendUserID.Text,txtPhone.Text);
			BindData();
			txtName.Text		= String.Empty;
			txtEmail.Text		= String.Empty;
			txtFriendUserID.Text	= String.Empty;
			txtPhone.Text		= String.Empty;
		}

		private void datgrdAddressBook_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Index 0 of the action list means edit and 1 means delete; any other state makes a
			// row selection do nothing.
			if(rdobtnlstSelectAction.SelectedIndex==0)//수정
			{
				((DataGrid)sender).EditItemIndex = ((DataGrid)sender).SelectedIndex;
				BindData();
			}
			else if(rdobtnlstSelectAction.SelectedIndex==1)//삭제
			{
				PelvoRa.Components.WebmailDB webmailDB = new PelvoRa.Components.WebmailDB();
				// The entry ID is read from the text of the selected row's first cell, and
				// `Convert.ToInt32` throws if that text is not a number.
				int addessBookID								= Convert.ToInt32(((DataGrid)sender).Items[((DataGrid)sender).SelectedIndex].Cells[0].Text);
				webmailDB.DeleteAddressBook(addessBookID);
				((DataGrid)sender).SelectedIndex				= -1;
				BindData();
			}
		}

		private void datgrdAddressBook_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			// Only the row in edit mode is touched. It is reread by the ID in its first cell, and
			// the four template text boxes found in cell 2 are filled. If no record is read, the
			// boxes keep their bound values, and the reader is closed either way.
			if(e.Item.ItemType==ListItemType.EditItem)
			{
				PelvoRa.Components.WebmailDB webmailDB = new PelvoRa.Components.WebmailDB();
				int addessBookID								= Convert.ToInt32(e.Item.Cells[0].Text);
				System.Data.SqlClient.SqlDataReader reader	= webmailDB.GetOneAddressBook(addessBookID);
				if(reader.Read())
				{
					TextBox txtEditName						= (TextBox)e.Item.Cells[2].FindControl("txtSelName");
					txtEditName.Text							= reader["Name"].ToString();
					TextBox txtEditEmail						= (TextBox)e.Item.Cells[2].FindControl("txtSelEmail");
					txtEditEmail.Text						= reader["Email"].ToString();
					TextBox txtEditPhone						= (TextBox)e.Item.Cells[2].FindControl("txtSelPhone");
					txtEditPhone.Text						= reader["Phone"].ToString();
					TextBox txtEditFriendUserID				= (TextBox)e.Item.Cells[2].FindControl("txtSelFriendUserID");
					txtEditFriendUserID.Text					= reader["FriendUserID"].ToString();
				}
				reader.Close();
			}
		}

		private void datgrdAddressBook_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// The edited values are read from the edit row's template boxes and saved by ID. The
			// arguments go in the order name, email, phone, friend ID. Clearing both indexes then
			// returns the grid to read mode.
			int addessBookID		= Convert.ToInt32(e.Item.Cells[0].Text);
			TextBox txtEditName	= (TextBox)e.Item.Cells[2].FindControl("txtSelName");
			TextBox txtEditEmail	= (TextBox)e.Item.Cells[2].FindControl("txtSelEmail");
			TextBox txtEditPhone	= (TextBox)e.Item.Cells[2].FindControl("txtSelPhone");
			TextBox txtEditFriendUserID	= (TextBox)e.Item.Cells[2].FindControl("txtSelFriendUserID");

			PelvoRa.Components.WebmailDB webmailDB = new PelvoRa.Components.WebmailDB();
			webmailDB.UpdateOneAddressBook(addessBookID,txtEditName.Text,txtEditEmail.Text,txtEditPhone.Text,txtEditFriendUserID.Text);

			((DataGrid)source).EditItemIndex		= -1;
			((DataGrid)source).SelectedIndex		= -1;
			BindData();
		}

		/// <summary>
		/// Changing the sort only rebinds, so the page index is kept and `BindData` clamps it if
		/// needed.
		/// </summary>
		private void drpdnlstSortMethod_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			BindData();
		}
		
		/// <summary>
		/// Leaves the data unchanged and just takes the grid out of edit and selection mode.
		/// </summary>
		private void datgrdAddressBook_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			((DataGrid)source).EditItemIndex		= -1;
			((DataGrid)source).SelectedIndex		= -1;
			BindData();
		}
	}
}
