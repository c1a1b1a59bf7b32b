/*
 * Lists the signed-in user's received messages one page at a time, sends a message to a user ID
 * that is typed in or picked from the address book, and deletes messages from that list. On the
 * first request Page_Load fills the address-book drop-down, binds the message list and copies the
 * "to" request value into the recipient box. On every request it wires Enter in the recipient box
 * to the send button and attaches the grid's exported pager. BindData is the one path that loads,
 * clamps and binds the list, and the page-change and delete handlers call it after changing state.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace PelvoRa.MyPage
{
	/// <summary>
	///		UserMessageManage에 대한 요약 설명입니다.
	/// </summary>
	public abstract class UserMessageManage : PortalModuleControl
	{
		protected System.Web.UI.WebControls.TextBox txtReciveUserID;
		protected System.Web.UI.WebControls.DropDownList drpdnlstAddressBook;
		protected System.Web.UI.WebControls.TextBox txtMessage;
		protected MyWebLibs.ServerControls.PagerSkinGrid pgrskngrdMessageList;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.WebControls.PlaceHolder placehdrTopPager;
		protected System.Web.UI.WebControls.PlaceHolder placehdrBottomPager;
		protected System.Web.UI.WebControls.Button btnSend;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 사용자 페이지에서 인스턴트되면 한번만 초기화된다.
			if (!IsPostBack)
			{
				//사용자 주소록 리스트 덤프
				PelvoRa.Components.WebmailDB db = new PelvoRa.Components.WebmailDB();
				DataSet ds = db.GetUserAddressBook(this.Page.User.Identity.Name,"Name");
				drpdnlstAddressBook.DataSource = ds.Tables[0].DefaultView;
				drpdnlstAddressBook.DataTextField ="Name";
				drpdnlstAddressBook.DataValueField ="FriendUserID";
				drpdnlstAddressBook.DataBind();
				// The placeholder item is inserted after DataBind so it sits first with an empty
				// value; picking it clears the recipient box through the onchange script.
				drpdnlstAddressBook.Items.Insert(0, new ListItem("주소록",""));
				// Client-side only: copies the selected option's value (FriendUserID) into the
				// recipient text box without a postback.
				drpdnlstAddressBook.Attributes["onchange"] = "document.getElementById('" + txtReciveUserID.ClientID + "').value = document.getElementById('" + drpdnlstAddressBook.ClientID + "').options[document.getElementById('" + drpdnlstAddressBook.ClientID + "').selectedIndex].value";

				//메시지 리스트 덤프
				BindData();

				//QueryString 로 받은 UserID
				//WebControl을 사용하여 EventValidation을 하지못하는 관계(텍스트는 노사용)로 인해 발생하는
				//Error를 방지 하기 위해 PostBack 되지 않았을 때만 Querysting을 읽어들인다.
				txtReciveUserID.Text = MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["to"],"");
			}

			//Enter Key 로 텍스트 입력 
			txtReciveUserID.Attributes["onkeypress"] = "if (event.keyCode==13 && Page_ClientValidate()) {"+Page.GetPostBackEventReference(btnSend)+";return false;}";

			//페이저 붙임
			placehdrTopPager.Controls.Add(pgrskngrdMessageList.ExportedPager);
			placehdrBottomPager.Controls.Add(pgrskngrdMessageList.ExportedPager);
		}

		public void BindData()
		{
			ArrayList templist = new ArrayList();
			string strUserID = this.Page.User.Identity.Name;
			PelvoRa.Components.MyPageDB MyPageDB = new PelvoRa.Components.MyPageDB();
			DataSet ds = MyPageDB.GetUserMessageList(strUserID);
			
			int pageSize = pgrskngrdMessageList.PageSize;
			int pageIndex = pgrskngrdMessageList.CurrentPageIndex;
			int MessageCount;

			DataView myDataView;
			myDataView = ds.Tables[0].DefaultView;

			MessageCount = myDataView.Count;
			// Steps back while the current page would start at or past the last message, e.g.
			// after deleting the only row of the last page. Example: size 10, index 2, count 20
			// gives 20>=20, so index 1; 10>=20 fails and it stops. With count 0 it falls to -1,
			// which the next check raises to 0.
			while (pageSize * pageIndex >= MessageCount)
				pageIndex --;
			if (pageIndex < 0)
				pageIndex = 0;

			pgrskngrdMessageList.CurrentPageIndex = pageIndex;
			// The grid gets the full total while only one page of items is bound, so the pager
			// counts pages from the total.
			pgrskngrdMessageList.VirtualItemCount = MessageCount;


			int firstIndex =  pageIndex * pageSize;
			// Example: size 10, index 1, 15 messages gives first 10 and end 15.
			int endIndex =  firstIndex + pageSize <= MessageCount? firstIndex + pageSize : MessageCount;
			//깨알같은 로딩시간 압축
			for (int i=firstIndex; i<endIndex ; i++)
			{
				//한개의 MessageContent 클래스에 정보를 담아 ArryList에 Add 한다.
				PelvoRa.Components.MessageContent cMessage = new PelvoRa.Components.MessageContent();
                cMessage.ID = (int)myDataView[(int)i] ["ID"];
				cMessage.SendUserID = myDataView[(int)i] ["SendUserID"].ToString();
				cMessage.RecivedDate =(System.DateTime)myDataView[(int)i] ["RecivedDate"];
				cMessage.Message = myDataView[(int)i] ["Message"].ToString();
				cMessage.SenderName = myDataView[(int)i] ["Name"].ToString();
				cMessage.SenderEmail = myDataView[(int)i] ["Email"].ToString();
				// Every item carries the recipient box's client ID for use by the grid's item
				// markup.
				cMessage.ReciveUserIDBoxID = txtReciveUserID.ClientID;
				templist.Add(cMessage);
			}

			pgrskngrdMessageList.DataSource = templist;
			pgrskngrdMessageList.DataBind();
		}
		#region 웹 폼 디자이너에서 생성한 코드

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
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
			this.btnSend.Click += new System.EventHandler(this.btnSend_Click);
			this.pgrskngrdMessageList.PageIndexChanged +=new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.pgrskngrdMessageList_PageIndexChanged);
			this.pgrskngrdMessageList.DeleteCommand +=new DataGridCommandEventHandler(pgrskngrdMessageList_DeleteCommand);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnSend_Click(object sender, System.EventArgs e)
		{
			//메시지를 저장하고 보낸다.
			PelvoRa.Components.MyPageDB MyPageDB = new PelvoRa.Components.MyPageDB();
			// A return of -1 shows the alert; the message box is cleared either way.
			int wrongInput = MyPageDB.SendUserMessage(txtReciveUserID.Text, this.Page.User.Identity.Name, txtMessage.Text);
			if (wrongInput == -1)
				MyWebLibs.Utilities.CommonMethods.PrintMsgBack("존제하지 안는 ID입니다.");
			txtMessage.Text = "";
		}

		/// <summary>
		/// The index must be set before BindData, which reads CurrentPageIndex to choose the rows.
		/// </summary>
		private void pgrskngrdMessageList_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			// 페이지 인덱스값을 업데이트한다.
			((MyWebLibs.ServerControls.PagerSkinGrid)source).CurrentPageIndex = e.NewPageIndex;

			//OnLoad 가 작동하지 않으므로 바인드 한다.
			BindData();
		}

		private void pgrskngrdMessageList_DeleteCommand(object source, DataGridCommandEventArgs e)
		{
			// A non-numeric CommandArgument makes int.Parse throw FormatException.
			int MessageID = int.Parse(e.CommandArgument.ToString());
			PelvoRa.Components.MyPageDB MyPageDB = new PelvoRa.Components.MyPageDB();
			//받은 메시지 목록에 있는 메시지만 지운다.
			DataSet ds = MyPageDB.GetUserMessageList(this.Page.User.Identity.Name);
			// Deletes only when the ID is among the current user's received messages; otherwise
			// nothing is deleted and the list is just rebound.
			foreach (DataRow row in ds.Tables[0].Rows)
			{
				if ((int)row["ID"] == MessageID)
				{
					MyPageDB.DeleteMessage(MessageID);
					break;
				}
			}

			//바인드 한다.
			BindData();
		}
	}
}
