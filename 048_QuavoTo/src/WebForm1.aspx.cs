/*
 * On each load, appends a new WebUserControl1 and an empty Label after everything declared in the
 * page markup.
 */
namespace QuavoTo
{
    using System;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;


    /// <summary>
    /// WebForm1에 대한 요약 설명입니다.
    /// </summary>
    public class WebForm1 : System.Web.UI.Page
    {   
        protected PlaceHolder PlaceHolder1;
        

        private void Page_Load(object sender, System.EventArgs e)
        {   
            // 컨트롤 객체 생성
            WebUserControl1 control = new WebUserControl1();
            Label label = new Label();

            // 컨트롤 추가
            Controls.Add(control);
            // Controls added during Load catch up through Init and Load, so the user control's own
            // Load handler still runs.
            Controls.Add(label);
        }

        /// <summary>
        /// Has the RenderMethod delegate's shape and writes one fixed string to the given writer.
        /// </summary>
        public void dbRenderMethod(HtmlTextWriter output, Control container)
        {
            output.Write("이게 어대로 갈라나?");
        }

        protected override void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        private void InitializeComponent()
        {
            this.Load += new System.EventHandler(this.Page_Load);
        }
    }
}
