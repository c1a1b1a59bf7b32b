/*
 * Builds a CDO message from the To, From and Subject text boxes and a body chosen by the radio
 * list, then hands it to CDO, set to use the local pickup directory, for delivery. All the work
 * happens in the send button's click handler, which makes a fresh message and configuration on
 * each click.
 */
namespace QuavoTo.CDO_Exam
{
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using ADODB;

    /// <summary>
    /// CdoSeneMail에 대한 요약 설명입니다.
    /// </summary>
    public class CdoSeneMail : System.Web.UI.Page
    {
        #region ● 폼 디자이너에서 생성한 코드.


        /// <summary>
        /// ASP.NET binds these fields to the server controls with matching IDs in the page markup.
        /// </summary>
        protected System.Web.UI.WebControls.TextBox txtTo;
        protected System.Web.UI.WebControls.TextBox txtFrom;
        protected System.Web.UI.WebControls.TextBox txtSubject;
        protected System.Web.UI.WebControls.Button btnSend;
        protected System.Web.UI.WebControls.RadioButtonList rdobtnlstBodyCreationMethod;
        /// <summary>
        /// Holds either a URL or raw HTML, depending on the radio list.
        /// </summary>
        protected System.Web.UI.WebControls.TextBox txtBody;
        
        /// <summary>
        /// The click handler is attached during Init, so it is in place before postback events are
        /// raised later in the page lifecycle.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: This call is required by the ASP.NET Web Form Designer.
            //
            InitializeComponent();
            base.OnInit(e);
        }
        
        /// <summary>
        /// Designer 지원에 필요한 메서드입니다.
        /// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
        /// </summary>
        private void InitializeComponent()
        {    
            this.btnSend.Click += new EventHandler(this.btnSend_Click);
        }
        

        #endregion

        private void btnSend_Click(object sender, EventArgs e)
        {
            CDO.IMessage message = new CDO.MessageClass();
            CDO.IConfiguration configuration = new CDO.ConfigurationClass();
            Fields fields = configuration.Fields;
            // Pickup mode has CDO write the message as a file into the local SMTP service's pickup
            // folder instead of opening a network connection.
            fields[@"http://schemas.microsoft.com/cdo/configuration/sendusing"].Value = CDO.CdoSendUsing.cdoSendUsingPickup;
            fields[@"http://schemas.microsoft.com/cdo/configuration/smtpserver"].Value = "";

            // Update commits the field values; the configuration is attached to the message only
            // after this.
            fields.Update();
            message.Configuration = (CDO.Configuration) configuration;

            message.To = txtTo.Text;
            message.From = txtFrom.Text;
            message.Subject = txtSubject.Text;
            // Index 0 treats txtBody as a URL to fetch; any other selection, including none (-1),
            // uses the text as HTML markup.
            if (rdobtnlstBodyCreationMethod.SelectedIndex == 0)
            {
                // 입력한 URL의 페이지로 MHTML 본문을 만듭니다.
                message.CreateMHTMLBody(txtBody.Text, CDO.CdoMHTMLFlags.cdoSuppressAll, "", "");
            }
            else
            {
                message.HTMLBody = txtBody.Text;
            }

            // If Send throws, nothing here catches it, so the confirmation below appears only when
            // Send returns.
            message.Send();

            Response.Write("메일을 전송하였습니다.<br>");
        }
    }
}
