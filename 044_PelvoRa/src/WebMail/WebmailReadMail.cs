/*
 * Shows one mailbox of the signed-in user as a paged grid, opens a single mail in place of the
 * grid, and moves or deletes selected mails. On first load, Page_Load reads the mailbox type from
 * the request, stores it in ViewState and binds the grid through BindData. BindData and
 * CreateDataSource rebuild just the current page's rows from WebmailDB on every rebind. The list
 * and content views are two placeholders toggled by the handlers, and ViewState carries both the
 * mailbox type and the id of the mail being read between postbacks.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.WebMail
{
	/// <summary>
	/// Page code-behind for the mail reading module; the designer-declared controls below are wired
	/// to handlers in InitializeComponent.
	/// </summary>
	public abstract class WebmailReadMail: PortalModuleControlEx 
	{
		/// <summary>
		/// Only one of the two placeholders is visible at a time: the list view or the single-mail
		/// view.
		/// </summary>
		protected System.Web.UI.WebControls.PlaceHolder placehdrMailList;
		protected System.Web.UI.WebControls.PlaceHolder placehdrMailContent;

		protected System.Web.UI.WebControls.LinkButton lnkbtnToMailList;
		//메일 내용
		protected System.Web.UI.WebControls.Label lblSubject;
		protected System.Web.UI.WebControls.Label lblRegDate;
		protected System.Web.UI.WebControls.Label lblTo;
		protected System.Web.UI.WebControls.Label lblContent;
		protected System.Web.UI.WebControls.Repeater repeatFiles;
		protected System.Web.UI.WebControls.DataGrid datgrdMailList;
		protected System.Web.UI.WebControls.Button btnDeleteAll;
		protected System.Web.UI.WebControls.Button btnToWastebasket;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnReplyMail;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnDeleteMail;

		protected System.Web.UI.WebControls.HyperLink hyplnkFrom;
		protected System.Web.UI.WebControls.HyperLink hyplnkAddAddressBook;


		protected System.Web.UI.WebControls.Label lblMailBoxType1;
		protected System.Web.UI.WebControls.Label lblMailBoxType2;

		protected System.Web.UI.WebControls.Button btnDeleteWastebasket;
		protected System.Web.UI.WebControls.Button btnToRecivedBoxMail;
		




		///<summary>
		/// 초기화되는 동안 호출됩니다. Page_Load이벤트 핸들러 부터 호출됩니다.
		///</summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack)
			{
				// The mailbox type comes from the query or form and falls back to the received
				// box; it must be 0 to 2, because it indexes the three-entry label array directly.
				int mailboxtype =
					CommonMethods.RequestInt(Request.Params["mailboxtype"], (byte)MailBoxTypes.Recived);

				string[] strMailTypeArr = {"받은 편지함", "보낸 편지함", "지운 편지함"};

				lblMailBoxType1.Text=strMailTypeArr[mailboxtype];
				lblMailBoxType2.Text=strMailTypeArr[mailboxtype];

				// Kept in ViewState because later postbacks skip this block yet still need the
				// mailbox type for binding and moving.
				ViewState["mailBoxType"] = mailboxtype;
			
				// Adjusts the action buttons per mailbox: the sent box hides both move buttons,
				// and the wastebasket shows the empty button and relabels the move button so it
				// moves mail back to received.
				switch (mailboxtype)
				{
					case (byte)MailBoxTypes.Recived:
						btnToRecivedBoxMail.Text="휴지통";
						break;
					case (byte)MailBoxTypes.Send:
						btnToWastebasket.Visible=false;
						btnToRecivedBoxMail.Visible=false;
						break;
					case (byte)MailBoxTypes.WasteBasket:
						btnDeleteWastebasket.Visible=true;
						btnToWastebasket.Text="받은 편지함으로";
						break;
				}

				BindData();
			}
		}


		private void BindData()
		{
			datgrdMailList.DataSource=CreateDataSource();
			datgrdMailList.DataBind();
		}


		/// <summary>
		/// Counts checkboxes registered in the client-side array during this request; a new control
		/// instance starts it at zero on each request.
		/// </summary>
		private int registerArrayCount=0;

		/// <summary>
		/// Builds a table holding only the current page's rows, with the total row count set as
		/// VirtualItemCount so the grid's pager spans the whole mailbox.
		/// </summary>
		private ICollection CreateDataSource()
		{
			DataTable dataTable=new DataTable();
			dataTable.Columns.Add(new DataColumn("ID", typeof(System.Int32)));
			dataTable.Columns.Add(new DataColumn("No", typeof(System.Int32)));
			dataTable.Columns.Add(new DataColumn("FileAttach", typeof(System.String)));
			dataTable.Columns.Add(new DataColumn("Subject", typeof(System.String)));
			dataTable.Columns.Add(new DataColumn("From", typeof(System.String)));
			dataTable.Columns.Add(new DataColumn("FromAddress", typeof(System.String)));
			dataTable.Columns.Add(new DataColumn("MailSize", typeof(System.Int32)));
			dataTable.Columns.Add(new DataColumn("RegDate", typeof(System.String)));
			//테이블 만들기

			DataRow dataRow;
			WebmailDB mailDB= new WebmailDB();
			// Reloads the full mail list on each bind; paging is done here rather than by the
			// grid.
			DataSet dataSet=mailDB.GetUserMailList(Page.User.Identity.Name, (byte)(int)ViewState["mailBoxType"]);
			DataRowCollection rowCollection=dataSet.Tables[0].Rows;
			int rowCount=rowCollection.Count;

			int pageSize=datgrdMailList.PageSize;
			int currentPage=datgrdMailList.CurrentPageIndex;
			// Steps the page index back while it lies past the last row, e.g. after deletes. With
			// 10 per page and 25 rows, page 3 gives 30 >= 25 and drops to 2. With no rows the loop
			// stops at -1, and the check below resets it to 0.
			while (pageSize*currentPage >= rowCount)
			{
				currentPage--;
			}
			if (currentPage < 0)
				currentPage=0;
			datgrdMailList.CurrentPageIndex=currentPage;
			datgrdMailList.VirtualItemCount=rowCount;

			// The No column counts down from the rows remaining: page 2 of 25 rows with 10 per
			// page gives start 20, end 25 and numbers 5, 4, 3, 2, 1.
			int cnt=rowCount - pageSize*currentPage;
			int start = currentPage*pageSize;
			int end = (start + pageSize) <= rowCount ? (start + pageSize) : rowCount;


			for(int i=start; i < end; i++)
			{
				dataRow = dataTable.NewRow();
				dataRow[0]=rowCollection[i]["ID"].ToString();
				dataRow[1]=cnt--;
				// Picks between two icon file names based on the stored attachment flag.
				dataRow[2]=((bool)rowCollection[i]["FileAttach"])? "attach.gif":"attach-blink.gif";

				// Unread mail gets a bold subject; the subject is HTML-encoded before the tags are
				// added, so only the bold markup is rendered.
				if ((bool)rowCollection[i]["Viewed"]==false)
					dataRow[3] = "<b>" + Server.HtmlEncode(rowCollection[i]["Subject"].ToString()) + "</b>";
				else
					dataRow[3] = Server.HtmlEncode(rowCollection[i]["Subject"].ToString());


				string from=rowCollection[i]["From"].ToString();
				int index=from.IndexOf("<");
				if (index < 0)
					index=0;
				dataRow[4]=from.Substring(0, index);
				dataRow[5]=from.Substring(index).Replace("<","").Replace(">","");
				// Integer division, so 1500 bytes shows as 1 and anything under 1024 shows as 0.
				dataRow[6]=((int)rowCollection[i]["MailSize"])/1024;//byte,-> kbyte
				dataRow[7]=Convert.ToDateTime(rowCollection[i]["RegDate"]).ToString("yyyy년 MM월 dd일");

				dataTable.Rows.Add(dataRow);
			}
			
			DataView dataView = new DataView(dataTable);
			return dataView;
		}
		

		#region OnInit() 및 Web Form 디자이너에서 생성한 코드
		/// <summary>
		/// InitializeComponent runs before base.OnInit so the event handlers, including Load, are
		/// attached before the page raises them.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 양식 디자이너에 필요합니다.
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
			this.btnDeleteAll.Click += new System.EventHandler(this.btnDeleteAll_Click);
			this.btnToWastebasket.Command += new CommandEventHandler(this.btnToWastebasket_Command);
			this.btnDeleteWastebasket.Click += new System.EventHandler(this.btnDeleteWastebasket_Click);

			this.datgrdMailList.ItemCommand += new DataGridCommandEventHandler(this.datgrdMailList_ItemCommand);
			this.datgrdMailList.PageIndexChanged += new DataGridPageChangedEventHandler(this.datgrdMailList_PageIndexChanged);

			this.datgrdMailList.ItemDataBound += new DataGridItemEventHandler(this.datgrdMailList_ItemDataBound);
			this.btnToRecivedBoxMail.Click += new System.EventHandler(this.btnToRecivedBoxMail_Click);
			this.lnkbtnToMailList.Click += new System.EventHandler(this.lnkbtnToMailList_Click);
			this.btnReplyMail.ServerClick += new System.EventHandler(this.btnReplyMail_ServerClick);
			this.btnDeleteMail.ServerClick += new EventHandler(this.btnDeleteMail_ServerClick);

			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Builds a compose link that puts the row's sender address, URL-encoded, in the to
		/// parameter.
		/// </summary>
		protected string GetWriteMailLink(object dataItem)
		{
			return GetLink("메일쓰기") + "&mode=send&to=" + Server.UrlEncode((string)DataBinder.Eval(dataItem, "FromAddress"));
		}



		/// <summary>
		/// The grid does not page by itself here, so the new index is stored and the page is
		/// rebuilt through CreateDataSource.
		/// </summary>
		private void datgrdMailList_PageIndexChanged(object source, DataGridPageChangedEventArgs e)
		{
			((DataGrid)source).CurrentPageIndex=e.NewPageIndex;
			BindData();
		}


		/// <summary>
		/// Switches to the single-mail view for the clicked row; the mail id is read from the text
		/// of the first cell, so that column must show the ID.
		/// </summary>
		private void datgrdMailList_ItemCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			if (((LinkButton)e.CommandSource).CommandName == "ViewContent")
			{
				int id = Convert.ToInt32(e.Item.Cells[0].Text);
				// Remembered for the reply, delete and move handlers that run on later postbacks.
				ViewState["CurentMailID"] = id;

				placehdrMailList.Visible=false;
				placehdrMailContent.Visible=true;

				WebmailDB mailDB= new WebmailDB();
				// The reader holds two result sets: the mail itself, then its attachments, read
				// after NextResult.
				SqlDataReader reader = mailDB.GetMailContent(id);
				if (reader.Read())
				{
					lblSubject.Text=Server.HtmlEncode((string)reader["Subject"]);
					string from=(string)reader["From"];

					hyplnkFrom.Text= Server.HtmlEncode(from);
					hyplnkFrom.NavigateUrl=GetLink("메일쓰기") + "&mode=send&to=" + Server.UrlEncode(from);
				
					string name=string.Empty;
					int index=from.IndexOf("<");
					if (index != -1)
						name=from.Substring(0,index);
					else
						index=0;
					// For the address-book link, the name is the part before "<", and the email is
					// the rest including the angle brackets, or the whole sender when there is
					// none.
					hyplnkAddAddressBook.NavigateUrl= GetLink("주소록관리") + "&name=" + name + "&email=" + from.Substring(index);
				
					lblRegDate.Text=Convert.ToDateTime(reader["RegDate"]).ToString("yyyy년 MM월 dd일 HH:mm");

					// HTML bodies are shown as stored; an empty HTML body falls back to the text
					// body, encoded and with newlines turned into line breaks.
					string htmlContent = (string)reader["HtmlBody"];
					if (htmlContent.Trim()==string.Empty)
						htmlContent=Server.HtmlEncode((string)reader["TextBody"]).Replace("\n","<br>");
					lblContent.Text=htmlContent;

					lblTo.Text=Server.HtmlEncode(((string)reader["To"]).Replace(";",","));
				}
				// Marks the mail as viewed whether or not a row was read.
				mailDB.UserMailViewed(id);
			
				//File Attach List
				DataTable fileTable=new DataTable();
				fileTable.Columns.Add(new DataColumn("FileName", typeof(System.String)));
				fileTable.Columns.Add(new DataColumn("FileLink", typeof(System.String)));
				fileTable.Columns.Add(new DataColumn("FileSize", typeof(Int32)));


				reader.NextResult();
				while(reader.Read())
				{
					DataRow row = fileTable.NewRow();
					row[0]=reader["FileName"].ToString();
					row[1]="/WebMail/DownloadMailAttach.ashx?file=" + row[0].ToString() 
						              + "&savedFile=" + reader["SavedFileName"].ToString()+ "&bypass=true";
					// Attachment size in whole kilobytes, truncated like the list's mail size.
					row[2]=((int)reader["Size"])/1024;

					fileTable.Rows.Add(row);
				}

				repeatFiles.DataSource=new DataView(fileTable);
				repeatFiles.DataBind();
				// Closed only after both result sets have been consumed.
				reader.Close();

			}

		}

		private void datgrdMailList_ItemDataBound(object sender, DataGridItemEventArgs e)
		{
			if (e.Item.ItemType == System.Web.UI.WebControls.ListItemType.AlternatingItem 
				|| e.Item.ItemType == System.Web.UI.WebControls.ListItemType.Item)
			{
				// Registers each data row's checkbox in a client array read by the check-all
				// script. The count guard stops registration at the number of rows in the bound
				// source, so a second bind in the same request adds no duplicates.
				if (((ICollection)((DataGrid)sender).DataSource).Count > registerArrayCount)
				{
					CheckBox chkboxCheck = (CheckBox)e.Item.Cells[1].FindControl("chkboxCheck");

					chkboxCheck.Attributes["onclick"]="__webmailSetCheckAllBox()";

					Page.RegisterArrayDeclaration("__WebmailReadListCheckBoxArr", "document.getElementById(\"" + chkboxCheck.ClientID + "\")");
					registerArrayCount++;
				}
			}
		}

		/// <summary>
		/// Returns from the content view to the list and rebinds it so read flags and moves show
		/// up.
		/// </summary>
		private void lnkbtnToMailList_Click(object sender, System.EventArgs e)
		{
			placehdrMailList.Visible=true;
			placehdrMailContent.Visible=false;
			BindData();
		}

		/// <summary>
		/// Deletes every checked row on the current page and passes the user's attachment folder to
		/// DeleteMail.
		/// </summary>
		private void btnDeleteAll_Click(object sender, System.EventArgs e)
		{
			string strUserId=Page.User.Identity.Name;
			// The folder path depends on the usersInfo cookie carrying UserDir together with the
			// signed-in user name.
			string strUserDir=Request.Cookies["usersInfo"]["UserDir"].ToString();
			string usersMailFileDir=MapPath("/User/UserDir/" + strUserDir + "/" + strUserId + "/mail_file/");
			WebmailDB mailDB= new WebmailDB();
			foreach (DataGridItem item in datgrdMailList.Items)
			{
				CheckBox chkboxCheck = (CheckBox)item.Cells[1].FindControl("chkboxCheck");
				bool onOff = chkboxCheck.Checked;
				if (onOff)
				{
					mailDB.DeleteMail(Convert.ToInt32(item.Cells[0].Text), usersMailFileDir);
				}
			}
			BindData();
		}

		/// <summary>
		/// Moves checked rows between received and wastebasket: from received they go to the
		/// wastebasket, from any other box they go to received.
		/// </summary>
		private void btnToWastebasket_Command(object sender, System.Web.UI.WebControls.CommandEventArgs e)
		{
			byte moveMailBoxType= (int)ViewState["mailBoxType"]==(byte)MailBoxTypes.Recived 
				? (byte)MailBoxTypes.WasteBasket : (byte)MailBoxTypes.Recived ;

			WebmailDB mailDB= new WebmailDB();
			foreach (DataGridItem item in datgrdMailList.Items)
			{
				CheckBox chkboxCheck = (CheckBox)item.Cells[1].FindControl("chkboxCheck");
				bool onOff = chkboxCheck.Checked;
				if (onOff)
				{
					mailDB.MoveMailBox(Convert.ToInt32(item.Cells[0].Text), moveMailBoxType);
				}
			}
			BindData();
		}

		/// <summary>
		/// Reverses the HtmlEncode applied when the mail was shown, then URL-encodes the subject
		/// and sender for the compose page query string.
		/// </summary>
		private void btnReplyMail_ServerClick(object sender, System.EventArgs e)
		{
			string subject=Server.UrlEncode(Server.HtmlDecode(lblSubject.Text));
			string toAddress=Server.UrlEncode(Server.HtmlDecode(hyplnkFrom.Text));
			Response.Redirect(GetLink("메일쓰기") + "&mode=reply&to=" + toAddress + "&subject=" + subject);
		}

		/// <summary>
		/// Deletes the mail currently open, using the id saved when it was opened, then goes back
		/// to the list.
		/// </summary>
		private void btnDeleteMail_ServerClick(object sender, System.EventArgs e)
		{
			string strUserId=Page.User.Identity.Name;
			string strUserDir=Request.Cookies["usersInfo"]["UserDir"].ToString();
			string usersMailFileDir=MapPath("/User/UserDir/" + strUserDir + "/" + strUserId + "/mail_file/");
			WebmailDB mailDB= new WebmailDB();
			mailDB.DeleteMail(Convert.ToInt32(ViewState["CurentMailID"]), usersMailFileDir);

			placehdrMailList.Visible=true;
			placehdrMailContent.Visible=false;
			BindData();
		}

		/// <summary>
		/// Empties the current box by re-reading its full list and deleting every mail, not just
		/// the checked ones.
		/// </summary>
		private void btnDeleteWastebasket_Click(object sender, System.EventArgs e)
		{
			string strUserId=Page.User.Identity.Name;
			string strUserDir=Request.Cookies["usersInfo"]["UserDir"].ToString();
			string usersMailFileDir=MapPath("/User/UserDir/" + strUserDir + "/" + strUserId + "/mail_file/");
			WebmailDB mailDB= new WebmailDB();
			DataSet dataSet=mailDB.GetUserMailList(Page.User.Identity.Name, (byte)(int)ViewState["mailBoxType"]);

			foreach (DataRow dataRow in dataSet.Tables[0].Rows)
			{
				mailDB.DeleteMail((int)dataRow["ID"], usersMailFileDir);
			}
			//delete mail
			BindData();
		}

		/// <summary>
		/// Moves the open mail using the same received/wastebasket toggle as the list's move
		/// button, then shows the refreshed list.
		/// </summary>
		private void btnToRecivedBoxMail_Click(object sender, System.EventArgs e)
		{
			int mailId=(int)ViewState["CurentMailID"];
			int moveMailBoxType = (int)ViewState["mailBoxType"]== (byte)MailBoxTypes.Recived ? 
						(byte)MailBoxTypes.WasteBasket : (byte)MailBoxTypes.Recived;

			WebmailDB mailDB= new WebmailDB();
			mailDB.MoveMailBox(mailId, (byte)moveMailBoxType);
		

			placehdrMailList.Visible=true;
			placehdrMailContent.Visible=false;
			BindData();
		}

	}
}
