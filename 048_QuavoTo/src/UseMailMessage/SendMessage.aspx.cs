namespace QuavoTo.UseMailMessage
{
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.Mail;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    /// <summary>
    /// MailMessage 클래스를 이용한 메일 전송입니다.
    /// </summary>
    public class AspNetMail : System.Web.UI.Page
    {
        private void Page_Load(object sender, System.EventArgs e)
        {
            MailMessage message = new MailMessage();

            message.To = "\"홍길동\"<webmaster@mail.example>";
            message.From = "\"홍길동\"<webmaster@mail.example>";
            message.Subject = "메일 전송 테스트";
            message.Body = "MailMessage를 이용한 메일 전송";
            SmtpMail.Send(message);

            Response.Write("메일을 전송했습니다.");
        }
        

        #region ● 폼 디자이너에서 생성한 코드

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
            this.Load += new System.EventHandler(this.Page_Load);
        }

		#endregion
    }
}
