/*
 * Composes and sends an outgoing web-mail message as a portal module control. On the first request
 * Page_Load prefills the recipient and subject from query parameters and binds avatar expressions
 * and the user's address book. Every request marks the form as multipart so files can be posted.
 * btnFileAttach_Click uploads files one at a time into a per-user temp_file folder and tracks them
 * in lstboxAttached, whose item values encode an order number and a byte size that GetNewValue
 * builds and GetFileSize reads back. btnSend_Click builds an HTML body, attaches those temp files,
 * sends through SMTP and can store a copy in the sent box within the mail quota.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;
using PelvoRa.WebMail;
using System.Configuration;
using System.Data.SqlClient;
using System.Text;
using System.IO;
using System.Web.Mail;

namespace PelvoRa.WebMail
{
	/// <summary>
	///		WriteMail에 대한 요약 설명입니다.
	/// </summary>
	public abstract class WebmailWriteMail : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.TextBox txtSubject;
		protected System.Web.UI.WebControls.TextBox txtMessage;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstFromat;
		protected System.Web.UI.WebControls.CheckBox chkboxUseAvatar;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstAvatarExp;
		/// <summary>
		/// Index 0 is never read as an attachment: sending starts at 1, deletion needs
		/// SelectedIndex &gt; 0, and GetNewValue reads the last value, so some item is expected to
		/// exist before any upload.
		/// </summary>
		protected System.Web.UI.WebControls.ListBox lstboxAttached;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileAttach;
		protected System.Web.UI.WebControls.CheckBox chkboxSaveSentBox;
		protected System.Web.UI.WebControls.Button btnFileAttach;
		protected System.Web.UI.WebControls.Button btnSend;
		protected System.Web.UI.WebControls.TextBox txtCC;
		protected System.Web.UI.WebControls.TextBox txtBcc;
		protected System.Web.UI.WebControls.Button btnFileDelete;
		protected System.Web.UI.WebControls.Label lblUploadedSize;
		protected System.Web.UI.WebControls.DropDownList drpdnlstAddrBookTo;
		protected System.Web.UI.WebControls.DropDownList drpdnlstAddrBookCc;
		protected System.Web.UI.WebControls.DropDownList drpdnlstAddrBookBcc;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.WebControls.TextBox txtTo;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// Prefills and bindings run only on the first request; postbacks rely on view state to
			// keep them.
			if( this.IsPostBack == false )
			{
				string mode = CommonMethods.RequestStr(Request.Params["mode"], string.Empty);
				// Any non-empty mode fills the To box, which is URL-decoded first and then
				// HTML-decoded.
				if( mode != string.Empty )
					txtTo.Text = Server.HtmlDecode(Server.UrlDecode(CommonMethods.RequestStr(Request.Params["to"], string.Empty)));

				// Only the mode "reply" adds the "[Re]" prefix to the subject passed in the query.
				if( mode == "reply" )
					txtSubject.Text = "[Re]" +  Server.UrlDecode(CommonMethods.RequestStr(Request.Params["subject"], string.Empty));

				PelvoRa.Components.AvatarDB avatarMgr  = new PelvoRa.Components.AvatarDB();
				SqlDataReader dr = avatarMgr.GetAvatarExpression();
				rdobtnlstAvatarExp.DataSource = dr;
				rdobtnlstAvatarExp.DataTextField = "Description";
				rdobtnlstAvatarExp.DataValueField = "ID";
				// The reader is bound before it is closed, because DataBind enumerates it.
				rdobtnlstAvatarExp.DataBind();
				dr.Close();

				//주소록을 드롭다운 리스트에 바인드
				PelvoRa.Components.WebmailDB webmailMgr = new PelvoRa.Components.WebmailDB();
				// One address-book DataSet sorted by Name feeds all three dropdowns, each showing
				// Name and carrying Email as its value.
				DataSet ds = webmailMgr.GetUserAddressBook(Page.User.Identity.Name, "Name");

				//주소록 To
				drpdnlstAddrBookTo.DataSource = ds.Tables[0].DefaultView;
				drpdnlstAddrBookTo.DataTextField = "Name";
				drpdnlstAddrBookTo.DataValueField = "Email";
				drpdnlstAddrBookTo.DataBind();
				// The inserted first item has an empty value, so choosing it clears the matching
				// text box.
				drpdnlstAddrBookTo.Items.Insert(0, new ListItem("주소록", "") );
                // On change, client script replaces the whole To box with the selected e-mail; it
                // does not append to it.
                drpdnlstAddrBookTo.Attributes["onchange"] = "document.getElementById('" + txtTo.ClientID + "').value = document.getElementById('" + drpdnlstAddrBookTo.ClientID +"').options[document.getElementById('" +  drpdnlstAddrBookTo.ClientID +"').selectedIndex].value";

				//주소록 Cc
				drpdnlstAddrBookCc.DataSource = ds.Tables[0].DefaultView;
				drpdnlstAddrBookCc.DataTextField = "Name";
				drpdnlstAddrBookCc.DataValueField = "Email";
				drpdnlstAddrBookCc.DataBind();
				drpdnlstAddrBookCc.Items.Insert(0, new ListItem("주소록", "") );
                drpdnlstAddrBookCc.Attributes["onchange"] = "document.getElementById('" + txtCC.ClientID + "').value = document.getElementById('" + drpdnlstAddrBookCc.ClientID +"').options[document.getElementById('" +  drpdnlstAddrBookCc.ClientID +"').selectedIndex].value";
				
				//주소록 Bcc
				drpdnlstAddrBookBcc.DataSource = ds.Tables[0].DefaultView;
				drpdnlstAddrBookBcc.DataTextField = "Name";
				drpdnlstAddrBookBcc.DataValueField = "Email";
				drpdnlstAddrBookBcc.DataBind();
				drpdnlstAddrBookBcc.Items.Insert(0, new ListItem("주소록", "") );
				drpdnlstAddrBookBcc.Attributes["onchange"] = "document.getElementById('" + txtBcc.ClientID + "').value = document.getElementById('" + drpdnlstAddrBookBcc.ClientID +"').options[document.getElementById('" +  drpdnlstAddrBookBcc.ClientID +"').selectedIndex].value";
                				



			}

			// Set on every request, because HtmlInputFile posts file content only in a multipart
			// form.
			Form.Enctype="multipart/form-data";
				
			// Put user code to initialize the page here
			btnFileAttach.Attributes["onclick"] = "AttachFileUploadCheck()";

			// The key makes the registration happen once per page, even if the control is
			// instantiated more than once.
			if( this.Page.IsStartupScriptRegistered("_WriteMailAttachVarSetup") == false )
			{
				string script = 
                     @"
<script language=javascript>
<!--
	fileAttach = document.getElementById('{0}');
	lstboxAttached = document.getElementById('{1}');
//-->
</script>
";
				// Exposes the file input and attachment list under their client IDs as page-level
				// script variables named fileAttach and lstboxAttached.
				script = string.Format(script, fileAttach.ClientID, lstboxAttached.ClientID);
                this.Page.RegisterStartupScript("_WriteMailAttachVarSetup", script);
			}		
		}

		/// <summary>
		///		디자이너 지원에 필요한 메서드입니다.
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		디자이너 지원에 필요한 메서드입니다.
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnFileAttach.Click += new System.EventHandler(this.btnFileAttach_Click);
			this.btnFileDelete.Click += new System.EventHandler(this.btnFileDelete_Click);
			this.btnSend.Click += new System.EventHandler(this.btnSend_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}


		private string MakeCheckLink(int id)
		{
			// Produces a 1x1 image whose URL carries the reception-check id, so a client that
			// loads the image requests SetReceptionCheck.ashx with that id.
			string link = "<img src=\"http://" + ConfigurationSettings.AppSettings["DomainName"] + "/Webmail/SetReceptionCheck.ashx?id=" + id + "\" height=\"1\" width=\"1\" />";
			
			return link;
		}


		/// <summary>
		/// Sends before any sent-box work, so a quota problem afterwards cannot stop the mail that
		/// has already gone out.
		/// </summary>
		private void btnSend_Click(object sender, System.EventArgs e)
		{
			// 글자 Format 넣기
			string message;
			// Format index 0 treats the text as plain: it is HTML-encoded and newlines become
			// <br>; any other choice passes the text through as raw HTML.
			if( rdobtnlstFromat.SelectedIndex == 0)
				message = Server.HtmlEncode(txtMessage.Text).Replace("\n", "<br>");
			else
				message = txtMessage.Text;

			string username = Page.User.Identity.Name;
			
			//
			// 메일을 보낸다.
			//
			// From이름은 쿠키에 등록되어 있다.
			string from = Request.Cookies["usersInfo"]["Name"].ToString() + " <" + username + "@" + ConfigurationSettings.AppSettings["DomainName"] +">";
			string userDir = Request.Cookies["usersInfo"]["UserDir"].ToString();

			PelvoRa.Components.WebmailDB webmailMgr = new PelvoRa.Components.WebmailDB();
			// The id returned here is the one embedded by MakeCheckLink, so the check row exists
			// before the body is built.
			int ReceptionCheckNo = webmailMgr.AddReceptionCheck(username, txtSubject.Text, txtTo.Text);
			
            MailMessage mail = new MailMessage();
			mail.From = from;
			mail.To = txtTo.Text;
			mail.Cc = txtCC.Text;
			mail.Bcc = txtBcc.Text;
			mail.Subject = txtSubject.Text;

			// 아바타가 있는 경우
			if( chkboxUseAvatar.Checked)
				mail.Body = message + "<br>" + AddAvatarToMailBody(rdobtnlstAvatarExp.SelectedIndex) + MakeCheckLink(ReceptionCheckNo);
			else
				mail.Body = message + MakeCheckLink(ReceptionCheckNo);

			// Always HTML, which matches both the <br> conversion and the embedded image tags.
			mail.BodyFormat = System.Web.Mail.MailFormat.Html;

			// 파일 붙이기를 처리한다.
			string attachPath = GetUserFolder(userDir, username, "temp_file");
			// Collects "name,size" pairs separated by ";", e.g. "a.txt,120;b.png,2048".
			string mailAttachCol = string.Empty;

			// Starts from the body's character count, not its byte count, and adds attachment
			// bytes to it.
			int totalSize = message.Length;
			// Begins at 1 to skip the first list item.
			for( int i = 1; i < lstboxAttached.Items.Count; i++ )
			{
				string attachName = Path.GetFileName(lstboxAttached.Items[i].Text);
				string attachFileSize = GetFileSize(lstboxAttached.Items[i].Value);

				// attachPath already ends with a separator, so the file name is appended directly.
				mail.Attachments.Add(new MailAttachment(attachPath + attachName));

				if( mailAttachCol == string.Empty )
					mailAttachCol += attachName + "," + attachFileSize;
				else
					mailAttachCol += ";" +  attachName + "," + attachFileSize;
                
				try
				{
					// A size that does not parse is left out of the total without failing the
					// send.
					totalSize += Convert.ToInt32(attachFileSize);
				}
				catch
				{
				}
			}

			// 메일을 보내기 전에 먼지 설정을 가져온 후 설정한다.
			string smtpServer = ConfigurationSettings.AppSettings["SmtpServer"];
			SmtpMail.SmtpServer = smtpServer;
            // SmtpServer is a static setting, so it is assigned just before each send.
            SmtpMail.Send(mail);
		
			// 보낸편지함에 저장하는 옵션을 선택한 경우 보낸 편지함에 저장한다.
			if( chkboxSaveSentBox.Checked )
			{
				// 메일용량을 체크하여 메일전송에만 성공한 경우와 보낸편지함에도 저장할 수 있는 경우를
				// 나누어 처리한다. (메일 보내는 것과 보낸 편지함에 저장하는 것을 함께 처리하지 않는다.
				// 보낸편지함에 저장하는 기능 때문에 메일전송 기능이 방해를 받아서는 안된다.)
				int mailSize = webmailMgr.GetUserMailTotalSize(username);
				// Compares the stored mail total plus this message with the limit, e.g. 9.5 MB
				// stored plus 0.6 MB against 10 MB is over.
				mailSize += totalSize;
		
				AdminDB admin = new AdminDB();
				// The global setting is in megabytes; for example 10 gives 10485760 bytes.
				int userMailLimitSize = Convert.ToInt32(admin.GetGlobalSetting("MailLimitSize")) * 1024 * 1024;

				if( userMailLimitSize < mailSize )
					CommonMethods.PrintMsgAndRedir("메일을 전송하였습니다. \\n\\n그러나 메일 할당량을 초과하여 보낸 편지함에 저장하지 못했습니다.", GetLink("메일메인") );
				else
				{
					string mailAttachPath = GetUserFolder(userDir, username, "mail_file");
					// Passes both the temp_file and the mail_file folders, along with the
					// attachment pairs and total size.
					webmailMgr.AddMail(username, txtSubject.Text, "",  message, txtTo.Text, from, txtCC.Text, txtBcc.Text, totalSize, 
									   DateTime.Now.ToString(), 1, mailAttachCol, attachPath, mailAttachPath);
				}
			}

			CommonMethods.PrintMsgAndRedir("메일을 전송하였습니다.", GetLink("메일메인"));
		}

		/// <summary>
		/// Builds layered avatar HTML for the signed-in user; it returns an empty string when the
		/// request is not authenticated.
		/// </summary>
		private string AddAvatarToMailBody(int expression )
		{
			if( Request.IsAuthenticated )
			{
				string username = Page.User.Identity.Name;
				string urlDomain = "http://" + ConfigurationSettings.AppSettings["DomainName"];
				
				string topHtml = @"
				<table cellSpacing=""0"" cellPadding=""0""  border=""0"" >
					<tr>
						<td align=""middle""  id=""cellInner"" runat=""server"">
							<DIV id=""character"" style=""OVERFLOW: hidden; WIDTH: 100%; HEIGHT: 100%""><IMG id=""blankImage"" src=""{0}/Avatar/images/blank.gif"" align=""absMiddle"" border=""0"">
					";

				// {1} sets the z-index from LayerNum, and {2} is concatenated directly after the
				// domain with nothing in between.
				string elemHtml = @"
				<DIV STYLE='position:absolute; left:0; top:0; z-index:{1}'>
				<img id=layerimgl1 src='{0}{2}' border=0 align=absmiddle></DIV>
					";

				string bottomHtml = @"
							</DIV>
						</td>
					</tr>
				</table>
				";

				StringBuilder sb = new StringBuilder();
				sb.Append("\n\n");
				sb.Append(string.Format(topHtml, urlDomain) + "\n");

				//현재 입고있는 옷정보를 읽어와서 아바타 생성
				PelvoRa.Components.AvatarDB avatarMgr = new PelvoRa.Components.AvatarDB();
				// The layers come from the user's current items; if no rows come back,
				// defaultAvatar remains true.
				SqlDataReader dr = avatarMgr.GetUserAvater(username);
				

				bool defaultAvatar = true;
				while( dr.Read() )
				{
					defaultAvatar = false;
					string appendValue = string.Format(elemHtml, urlDomain, dr["LayerNum"].ToString(), dr["ImageName"].ToString());
					sb.Append(appendValue + "\n");
				}
				dr.Close();

				//현재 아무 옷도 입지 않으면 기본 아바타를 아바타를 생성
				if( defaultAvatar )
				{
					// Used only when the user's query returned no rows at all.
					dr = avatarMgr.GetDefaultAvatar();

					while( dr.Read() )
					{
						string appendValue = string.Format(elemHtml, urlDomain, dr["LayerNum"].ToString(), dr["ImageName"].ToString());
						sb.Append(appendValue + "\n");
					}
					dr.Close();
				}

				//선택한 명함 표현이 있는 경우 
				if( expression != 0)
				{
					// Receives the selected list index, not the item value; index 0 adds no
					// expression layer.
					dr = avatarMgr.GetAvatarExpressionItem(expression);
					if( dr.Read() )
					{
						string appendValue = string.Format(elemHtml, urlDomain, dr["LayerNum"].ToString(), dr["ImageName"].ToString());
						sb.Append(appendValue + "\n");
					}
					dr.Close();
				}

				sb.Append(bottomHtml + "\n");

				return sb.ToString();
			}
			else
				return string.Empty;
		}

		/// <summary>
		///   첨부파일을 추가한다. 
		/// </summary>
		private void btnFileAttach_Click(object sender, System.EventArgs e)
		{
			// At 11 items (ten uploads plus the first item) further uploads are refused.
			if( lstboxAttached.Items.Count >= 11 )
				CommonMethods.PrintMsgBack("업로드할 파일수는 10개를 넘을수 없습니다.");
			else
			{
				string username = Page.User.Identity.Name;

				string userDir = Request.Cookies["usersInfo"]["UserDir"].ToString();

				// 업로드할 파일의 명을 등록
				string fileName = fileAttach.PostedFile.FileName;

				if( fileName.Trim() == string.Empty )
					CommonMethods.PrintMsgBack("업로드할 파일을 선택하세요.");
				else
				{
					// 사용자가 올바르지 않은 방식으로(네스케이프에서) 올린 파일의 명에서 원하는 파일명만 추출
					int startPos = fileName.LastIndexOf("\\");
					// Keeps the text after the last backslash; a backslash at position 0 is left
					// for Path.GetFileName.
					if( startPos > 0)
						fileName = fileName.Substring(startPos + 1);
					fileName = Path.GetFileName(fileName);
			
					foreach( ListItem li in lstboxAttached.Items)
					{
						// The case-insensitive comparison also covers the first item's text.
						if( fileName.ToLower() == li.Text.ToLower() )
						{
							CommonMethods.PrintMsgBack("동일한 이름을 가진 파일을 두개이상 선택할 수 없습니다.");
							return;
						}
					}
					
					// 업로드 용량제한이 넘지 않아야 한다.
					AdminDB admin = new AdminDB();
					int maxUplaodAllSize;
					try
					{
						// The setting is read in megabytes and converted to bytes.
						maxUplaodAllSize = Convert.ToInt32(admin.GetGlobalSetting("MailLimitSize")) * 1024 * 1024;
					}
					catch
					{
						// Fallback when the setting is missing or not numeric; it equals 20 * 1024
						// * 1024.
						maxUplaodAllSize = 20971520;
					}
			
					// 첨부파일의 리스트 박스 항목의 파일용량을 모두 구한다.
					int currAttachSize = 0;
					// Sizes that cannot be parsed count as zero.
					foreach(ListItem li in lstboxAttached.Items)
					{
						try
						{
							currAttachSize += Convert.ToInt32(GetFileSize(li.Value));
						}
						catch
						{
						}
					}

					// 큰 파일이 하나라도 있다면 그 파일도 체크해야 한다. 
					PelvoRa.Components.WebmailDB webmailMgr = new PelvoRa.Components.WebmailDB();
					// The quota check adds stored mail, the listed attachments and this upload,
					// and rejects when the sum reaches the limit.
					int mailSize = webmailMgr.GetUserMailTotalSize(username);

					string[] delFiles;
					// 메일의 용량에 리스트에 등록된 첨부 파일의 용량과 업로드하려는 파일의 용량을 더해서 
					// 제한 용량을 초과하지 못하도록 한다.
					if( mailSize + currAttachSize + fileAttach.PostedFile.ContentLength >= maxUplaodAllSize )
						CommonMethods.PrintMsgBack("할당된 사용량을 초과하였습니다.");
					else
					{
						// 해당 파일을 임시 디렉토리에 저장한다.
						string currDoDir = GetUserFolder(userDir, username, "temp_file");

						if( !Directory.Exists(currDoDir) )
							Directory.CreateDirectory(currDoDir);

						// 하루가 지난 파일들은 임시 디렉토리에서 삭제한다.
						delFiles = Directory.GetFiles(currDoDir);
						// Any file in the temp folder last written more than 24 hours ago is
						// removed before the new file is saved.
						foreach(string f in delFiles)
							if( DateTime.Now.AddDays(-1) > File.GetLastWriteTime(f))
								File.Delete(f);
                		
						// Shows kilobytes by integer division, e.g. 1500 + 600 bytes gives 2.
						lblUploadedSize.Text =( (fileAttach.PostedFile.ContentLength + currAttachSize)/1024).ToString(); 

						// A file with the same name already in the folder but not in the list
						// would be overwritten.
						fileAttach.PostedFile.SaveAs(currDoDir + fileName);

						// The value is built from the previous last item, so an item must be
						// appended only after GetNewValue reads that item.
						lstboxAttached.Items.Add( new ListItem(fileName, GetNewValue(fileAttach.PostedFile.ContentLength.ToString())) );

					}
				}	
			}

		}

		private void btnFileDelete_Click(object sender, System.EventArgs e)
		{
			// 첨부파일 삭제 아무파일도 선택되지 않았으면 아무일도 하지 않는다.
			if( lstboxAttached.SelectedIndex > 0 )
			{
				string username = Page.User.Identity.Name;
			
				string userDir = Request.Cookies["usersInfo"]["UserDir"].ToString();
				
				string currDoDir = GetUserFolder(userDir, username, "temp_file");

				// The file is deleted from disk before its list entry is removed, using the same
				// temp folder the upload used.
				File.Delete(currDoDir + Path.GetFileName(lstboxAttached.SelectedItem.Text));
				lstboxAttached.Items.RemoveAt(lstboxAttached.SelectedIndex);
			}
		}

		/// <summary>
		///  리스트 박스의 두번 파일의 Value에 쓰는 항목을 00,00의 방식으로 파일의 파일명,파일 용량 
		///  형식에 맞는 값을 Value 속성에 기록하게 한다.
		///  ( 존재하는 값중에 가장 큰 항목 +1 + addBValue)
		/// </summary>
		private string GetNewValue(string addBValue)
		{
			// Uses the last item's value; for example "032048" yields a head of 3.
			string retVal = lstboxAttached.Items[lstboxAttached.Items.Count - 1].Value;

			// The head is the first two characters, or only one if the value is shorter than two.
			int headNumberLength = retVal.Length >= 2 ? 2 : 1;
			int currHeadNumber = Convert.ToInt32(retVal.Substring(0, headNumberLength));
			currHeadNumber++;
			
			// Pads to two digits, so head 3 becomes "04", and appending "512" gives "04512".
			retVal = (currHeadNumber >= 10 ? "" : "0") + currHeadNumber.ToString();

			return retVal + addBValue;
		}

		/// <summary>
		/// Resolves a per-user subfolder under /User/UserDir and always returns it with a trailing
		/// separator, so callers append file names directly.
		/// </summary>
		private string GetUserFolder(string userDir, string username, string subDir)
		{
			string sep = Path.DirectorySeparatorChar.ToString();
			// The base is normalized with a trailing separator so the prefix test cannot match a
			// sibling folder whose name merely starts the same.
			string baseDir = Path.GetFullPath(MapPath("/User/UserDir/"));
			if( !baseDir.EndsWith(sep) )
				baseDir += sep;

			string dir = Path.GetFullPath(MapPath("/User/UserDir/" + userDir + "/" + username + "/" + subDir + "/"));
			if( !dir.EndsWith(sep) )
				dir += sep;

			// A userDir containing "..", or a resolved path outside the base (compared
			// case-insensitively), ends the request with HTTP 400.
			if( userDir.IndexOf("..") >= 0 || !dir.ToLower().StartsWith(baseDir.ToLower()) )
				throw new HttpException(400, "Invalid user directory.");

			return dir;
		}

		private string GetFileSize(string strFileSize)
		{
			// Drops the two-digit head, so "04512" gives "512"; values of two characters or fewer
			// yield an empty string, which the callers' parsing treats as zero.
			if( strFileSize.Length > 2 )
				return strFileSize.Substring(2);
			else
				return string.Empty;
		}

	}

}
