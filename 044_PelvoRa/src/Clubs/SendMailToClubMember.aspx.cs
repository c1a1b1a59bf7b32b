/*
 * Page for a club's sysop to email the other club members. On first load it checks the current
 * user against the club's SysopID, fills the avatar expression list and registers a startup script
 * that exposes the file input and attachment list to client script. The attach and delete buttons
 * keep files in the user's temp_file directory, with the list box holding each file's name as text
 * and its byte size as value. btnSend checks the sysop again, then sends one HTML message per
 * member with the listed files from index 1 on attached and, optionally, avatar HTML appended.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using System.Configuration;
using System.Data.SqlClient;
using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Clubs
{
	/// <summary>
	///		SendMailToClubMember에 대한 요약 설명입니다.
	/// </summary>
    public class SendMailToClubMember : System.Web.UI.Page
	{
        protected TextBox txtSubject;
        protected TextBox txtMessage;
        protected RadioButtonList rdobtnlstFromat;
        protected Label lblUploadedSize;
        protected ListBox lstboxAttached;
        protected System.Web.UI.WebControls.Button btnFileAttach;
        protected System.Web.UI.WebControls.Button btnFileDelete;
        protected CheckBox chkboxUseAvatar;
        protected RadioButtonList rdobtnlstAvatarExp;
        protected CheckBox chkboxSaveSentBox;
        protected Button btnSend;
        protected System.Web.UI.HtmlControls.HtmlInputFile fileAttach;
        /// <summary>
        /// -1 is passed as the fallback value; the club id is read again on every load, postbacks
        /// included.
        /// </summary>
        protected int _clubId;

        private void Page_Load(object sender, System.EventArgs e)
        {
            _clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);

            if( IsPostBack == false )
            {
                // This check runs only on the first load; btnSend_Click repeats it before sending.
                string strClubSysopID = GetClubSysopID();

                // 시삽만 들어올수 있다.
                if(strClubSysopID != Page.User.Identity.Name)
                    CommonMethods.PrintMsgAndClose("시삽만 이용할 수있는 페이지 입니다.");
                else
                {
                    AvatarDB avatarDB = new AvatarDB();
                    SqlDataReader drExpression = avatarDB.GetAvatarExpression();
                    rdobtnlstAvatarExp.DataSource = drExpression;
                    rdobtnlstAvatarExp.DataTextField = "Description";
                    rdobtnlstAvatarExp.DataValueField = "ID";
                    rdobtnlstAvatarExp.DataBind();
                    drExpression.Close();

                    // Clicking the attach button also runs the client function
                    // AttachFileUploadCheck.
                    btnFileAttach.Attributes["onclick"] = "AttachFileUploadCheck()";

                    // The script is registered once under this key; string.Format puts the
                    // rendered client ids into {0} and {1} so client code can find both controls.
                    if(! Page.IsStartupScriptRegistered("_WriteMailAttachVarSetup"))
                    {
                        string strWriteMailAttachVarSetup = @"
<script language=javascript>
<!--
	fileAttach = document.getElementById('{0}');
	lstboxAttached = document.getElementById('{1}');
//-->
</script>
";
                        strWriteMailAttachVarSetup = string.Format(strWriteMailAttachVarSetup, fileAttach.ClientID,
                                                                                        lstboxAttached.ClientID);
                        Page.RegisterStartupScript("_WriteMailAttachVarSetup", strWriteMailAttachVarSetup);
                    }

                }
            }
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
		#endregion

        private void btnFileAttach_Click(object sender, System.EventArgs e)
        {
            // Uploading is refused once the list holds 11 or more items.
            if(lstboxAttached.Items.Count >= 11)
                CommonMethods.PrintMsgBack("업로드할 파일수는 10개를 넘을수 없습니다.");
            else
            {
                string strUserId = Page.User.Identity.Name;
                // The user directory comes from the "UserDir" subkey of the "usersInfo" cookie.
                string strUserDir = Request.Cookies["usersInfo"]["UserDir"].ToString();

                string strFileName = fileAttach.PostedFile.FileName;
                
                if(strFileName.Trim() == string.Empty)
                {
                    CommonMethods.PrintMsgBack("업로드할 파일을 선택하세요.");
                    return;
                }

                // Strips any client-side path, so "C:\docs\a.txt" becomes "a.txt".
                int slashIndex = strFileName.LastIndexOfAny(new char[] {'\\', '/'});
                if(slashIndex >= 0)
                    strFileName = strFileName.Substring(slashIndex + 1);

                // Names are compared case-insensitively with the names already listed.
                foreach(ListItem li in lstboxAttached.Items)
                {
                    if(strFileName.ToLower() == li.Text.ToLower())
                    {
                        CommonMethods.PrintMsgBack("동일한 이를을 가진 파일을 두개이상 선택할 수 없습니다.");
                        return;
                    }
                }

                string strVirFileDir = "/User/UserDir/" + strUserDir + "/" + strUserId + "/temp_file/";
                string strRealFileDir = MapPath(strVirFileDir);

                if(!System.IO.Directory.Exists(strRealFileDir))
                    System.IO.Directory.CreateDirectory(strRealFileDir);

                // Before saving, files in the temp directory last written more than a day ago are
                // deleted.
                string[] strFiles = System.IO.Directory.GetFiles(strRealFileDir);
                foreach(string strFile in strFiles)
                {
                    if(DateTime.Now.AddDays(-1) > System.IO.File.GetLastWriteTime(strFile))
                    {
                        System.IO.File.Delete(strFile);
                    }
                }

                // Sums the byte sizes stored as item values at the Add below; values that do not
                // parse as integers are skipped.
                int iExtraSize = 0;
                foreach(ListItem li in lstboxAttached.Items)
                {
                    try
                    {
                        iExtraSize += Convert.ToInt32(li.Value);
                    }
                    catch
                    {
                    }
                }

                // Shows whole kilobytes by integer division; listed files of 3000 bytes plus a
                // 2000-byte upload give 4.
                lblUploadedSize.Text = ((fileAttach.PostedFile.ContentLength + iExtraSize)/1024).ToString();

                // The file is saved under its bare name, so it lands in the same directory that
                // btnFileDelete_Click and btnSend_Click read from.
                fileAttach.PostedFile.SaveAs(strRealFileDir + strFileName);
                lstboxAttached.Items.Add(new ListItem(strFileName, fileAttach.PostedFile.ContentLength.ToString()));
            }
        }

        private void btnFileDelete_Click(object sender, System.EventArgs e)
        {
            // Acts only when the selected index is above 0, so the item at index 0 is never
            // deleted here.
            if(lstboxAttached.SelectedIndex > 0)
            {
                string strUserId = Page.User.Identity.Name;
                string strUserDir = Request.Cookies["usersInfo"]["UserDir"].ToString();

                string strRealFileDir = MapPath("/User/UserDir/" + strUserDir + "/" + strUserId + "/temp_file/");

                // The file is deleted from disk before its list item is removed.
                System.IO.File.Delete(strRealFileDir + lstboxAttached.SelectedItem.Text);

                lstboxAttached.Items.RemoveAt(lstboxAttached.SelectedIndex);
            }
        }

        private void btnSend_Click(object sender, System.EventArgs e)
        {           
            if(GetClubSysopID() != Page.User.Identity.Name)
            {
                CommonMethods.PrintMsgAndClose("시삽만 이용할 수있는 페이지 입니다.");
                return;
            }

            // 메세지명은 HtmlEncoding 되어진다.
            string strBody;
            // The first format option encodes HTML and turns newlines into <br>, so "a<b" then a
            // newline then "c" becomes "a&lt;b<br>c"; otherwise the text is sent unchanged as
            // HTML.
            if(rdobtnlstFromat.SelectedIndex == 0)
                strBody = Server.HtmlEncode(txtMessage.Text).Replace("\n","<br>");
            else
                strBody = txtMessage.Text;

            string strUserId = Page.User.Identity.Name;
            // The sender becomes "Name <userid@domain>", using the cookie's Name and the
            // DomainName app setting.
            string strFrom = Request.Cookies["usersInfo"]["Name"].ToString() + " <" + Page.User.Identity.Name + "@" + 
                ConfigurationSettings.AppSettings["DomainName"] + ">";

            string strUserDir = Request.Cookies["usersInfo"]["UserDir"].ToString();


            System.Web.Mail.MailMessage mailMessage;

            ClubsDB objClbDB = new ClubsDB();
            // One message is built per member row; the sender's own row is skipped.
            DataSet ds = objClbDB.GetClubUserList(_clubId);
            foreach(DataRowView drv in ds.Tables[0].DefaultView)
            {
                string strEmail = drv["Email"].ToString().Trim(); // email
                string strName = drv["Name"].ToString(); // name
                string strSendTo = drv["UserID"].ToString().Trim(); // user id
                
                if(strSendTo == strUserId)
                    continue;

                // Members with no email get an address built from their user id and the DomainName
                // setting.
                if(strEmail == string.Empty)
                    strEmail = strSendTo + "@" + ConfigurationSettings.AppSettings["DomainName"];

                string strTo = strName + " <" + strEmail + ">"; // 받는 사람

                mailMessage = new System.Web.Mail.MailMessage();
                mailMessage.From = strFrom;				// From
                mailMessage.To = strTo;		// To
                mailMessage.Cc = "";
                mailMessage.Bcc = "";
                mailMessage.Subject = txtSubject.Text;
                if(chkboxUseAvatar.Checked)
                    mailMessage.Body = strBody + "<br>" + AddAvatarToMailBody(rdobtnlstAvatarExp.SelectedIndex);
                else
                    mailMessage.Body = strBody;
                mailMessage.BodyFormat = System.Web.Mail.MailFormat.Html;


                string strVirFileDir = "/User/UserDir/" + strUserDir + "/" + strUserId + "/temp_file/";
                string strRealFileDir = MapPath(strVirFileDir);
                string strSentAttachFiles = string.Empty;

                // Attachments start at list index 1. strSentAttachFiles collects "name,size" pairs
                // joined by ';', for example "a.txt,120;b.png,2048".
                for(int i = 1; i < lstboxAttached.Items.Count ; i ++)
                {
                    string strFileName = lstboxAttached.Items[i].Text;
                    mailMessage.Attachments.Add(new System.Web.Mail.MailAttachment(strRealFileDir + strFileName));

                    if(strSentAttachFiles == string.Empty)
                        strSentAttachFiles = strSentAttachFiles + strFileName + "," + lstboxAttached.Items[i].Value ;
                    else
                        strSentAttachFiles = strSentAttachFiles + ";" + strFileName + "," + lstboxAttached.Items[i].Value ;
                }

                string strSmtpServer = ConfigurationSettings.AppSettings["SmtpServer"];
                System.Web.Mail.SmtpMail.SmtpServer = strSmtpServer;

                // Each member gets a separate Send; an exception here ends the loop, so later
                // members are not sent to.
                System.Web.Mail.SmtpMail.Send(mailMessage);
            }
        }

        /// <summary>
        /// Reads the club row and returns its SysopID; the result of Read is not checked before the
        /// field is accessed.
        /// </summary>
        private string GetClubSysopID()
        {
            ClubsDB objClbDB = new ClubsDB();

            SqlDataReader dr = objClbDB.GetClub(_clubId); // 클럽정보읽음
            dr.Read();

            // SysopID 필드의 값을 읽습니다.
            string strClubSysopID = dr["SysopID"].ToString();
            dr.Close();
            return strClubSysopID;
        }

        /// <summary>
        /// Returns empty text for anonymous requests. Otherwise it builds a table of stacked image
        /// layers: format {0} is the http domain, {1} is LayerNum used as z-index, and {2} is
        /// ImageName appended directly after the domain.
        /// </summary>
        private string AddAvatarToMailBody(int expression)
        {
            if(!Request.IsAuthenticated) return string.Empty;

            string strUserId = Page.User.Identity.Name;
            string strDomain = "http://" + ConfigurationSettings.AppSettings["DomainName"];

            // 문자열
            string tableOpen = @"
				<table cellSpacing=""0"" cellPadding=""0""  border=""0"" >
					<tr>
						<td align=""middle""  id=""cellInner"" runat=""server"">
							<DIV id=""character"" style=""OVERFLOW: hidden; WIDTH: 100%; HEIGHT: 100%""><IMG id=""blankImage"" src=""{0}/Avatar/images/blank.gif"" align=""absMiddle"" border=""0"">
					";
            string images = @"
				<DIV STYLE='position:absolute; left:0; top:0; z-index:{1}'>
				<img id=layerimgl1 src='{0}{2}' border=0 align=absmiddle></DIV>
					";
            string tableClose = @"
							</DIV>
						</td>
					</tr>
				</table>
				";

            System.Text.StringBuilder sbTemp = new System.Text.StringBuilder();
            sbTemp.Append("\n\n");
            sbTemp.Append(string.Format(tableOpen,strDomain) + "\n");

            PelvoRa.Components.AvatarDB avatarDB = new PelvoRa.Components.AvatarDB();
            SqlDataReader drAvatar = avatarDB.GetUserAvater(strUserId);
            
            // This stays true only when the user's avatar query returns no rows, which switches to
            // the default avatar's layers.
            bool IsDefaultAvatar = true;
            string strTableRow ;
            while(drAvatar.Read())
            {
                strTableRow = string.Format(images, strDomain, drAvatar["LayerNum"].ToString(), drAvatar["ImageName"].ToString());
                sbTemp.Append(strTableRow + "\n");

                IsDefaultAvatar = false;
            }

            drAvatar.Close();

            if(IsDefaultAvatar) // 등록된 아바타 없으므로 기본 아바타 읽어서 Layer 뽑아냄
            {
                drAvatar = avatarDB.GetDefaultAvatar();
                while(drAvatar.Read())
                {
                    strTableRow = string.Format(images, strDomain, drAvatar["LayerNum"].ToString(), drAvatar["ImageName"].ToString());
                    sbTemp.Append(strTableRow + "\n");
                }
                drAvatar.Close();
            }

            // An expression value of 0, the first list item, adds no extra layer; any other value
            // adds the layer of that expression id if it exists.
            if(expression != 0) // 아바타 발언이 선택
            {
                SqlDataReader drAvatarExpress = avatarDB.GetAvatarExpressionItem(expression);
                if(drAvatarExpress.Read())
                {
                    string strTableRow2 = string.Format(images, strDomain, drAvatarExpress["LayerNum"].ToString(), drAvatarExpress["ImageName"].ToString());
                    sbTemp.Append(strTableRow2 + "\n");
                }
                drAvatarExpress.Close();
            }

            sbTemp.Append(tableClose + "\n");

            return sbTemp.ToString();
        }
	}
}
