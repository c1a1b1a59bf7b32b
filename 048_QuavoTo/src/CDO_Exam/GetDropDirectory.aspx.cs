namespace QuavoTo.CDO_Exam
{
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.IO;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using ADODB;

    /// <summary>
    /// 드롭 디렉토리에 들어간 메일의 정보를 불러오는 예제 페이지입니다.
    /// </summary>
    public class CdoGetDropDirectory : System.Web.UI.Page
    {
        static readonly string[] ServerFileTypes = { ".aspx", ".asmx", ".ashx", ".asax", ".ascx", ".axd", ".asp", ".asa", ".config",
            ".master", ".svc", ".rem", ".soap", ".cshtml", ".vbhtml", ".shtml", ".shtm", ".stm", ".cer" };

        #region ● 폼 디자이너에서 생성한 코드


        private void Page_Load(object sender, System.EventArgs e)
        {
            // 도착한 메일이 들어가는 드롭 디렉토리를 엽니다.
            CDO.IDropDirectory dropdirectory = new CDO.DropDirectoryClass();
            CDO.IMessages messages = dropdirectory.GetMessages("");

            // 메일을 하나씩 읽기
            foreach (CDO.IMessage mail in messages)
            {
                // 전체 경로에서 파일 이름만 추출합니다.
                string filepath = messages.get_FileName(mail);
                FileInfo fileinfo = new FileInfo(filepath);   
                filepath = fileinfo.Name;

                // 메일 정보 표시
                Response.Write("새 메일(<b>" + filepath + "</b>)이 도착했습니다.<br>");
                Response.Write("<b>From : </b>" + Server.HtmlEncode(mail.From) + "<br>");
                Response.Write("<b>To : </b>" + Server.HtmlEncode(mail.To) + "<br>");
                Response.Write("<b>Subject : </b>" + Server.HtmlEncode(mail.Subject) + "<br>");
               
                // 메일 본문을 얻어옵니다.
                Response.Write("<b>HTMLBody : </b>" + mail.HTMLBody + "<br>");

                Response.Write("<br>");

                // 첨부파일 처리
                foreach (CDO.IBodyPart item in mail.Attachments)
                {
                    // 파일 이름이 없는 파트는 건너뜁니다.
                    if (item.FileName == String.Empty)
                        continue;

                    // 저장 폴더를 지정합니다. 
                    ADODB.Stream filestm = item.GetStream();
                    string attachfolder = Request.ApplicationPath + "/CDO_Exam/Attachs/";
                    attachfolder = MapPath(attachfolder);
                    
                    // 추출한 첨부파일 스트림을 파일로 저장합니다.
                    // 서버가 실행하는 형식의 파일은 저장하지 않습니다.
                    if (Array.IndexOf(ServerFileTypes, Path.GetExtension(item.FileName.TrimEnd('.', ' ')).ToLower()) < 0)
                        filestm.SaveToFile(attachfolder + Path.GetFileName(item.FileName), SaveOptionsEnum.adSaveCreateOverWrite);
                    
                    // 파일 정보 표시
                    Response.Write("<b>첨부 파일 저장 : </b>" + Server.HtmlEncode(item.FileName) + " (" + filestm.Size + ")<br>");
                }
                
                Response.Write("<br><br>");
            }
        }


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
