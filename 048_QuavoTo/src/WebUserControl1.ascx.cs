/*
 * User control whose only work is adding one fixed literal text to its children each time it
 * loads.
 */
namespace QuavoTo
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;


    /// <summary>
    ///	WebUserControl1에 대한 요약 설명입니다.
    /// </summary>
    public class WebUserControl1 : System.Web.UI.UserControl
    {
        private void Page_Load(object sender, System.EventArgs e)
        {
            LiteralControl literal = new  LiteralControl("qqqqqqqq");
            Controls.Add(literal);
        }

        /// <summary>
        /// Wiring Load here lets the literal be added even when the control is created with new and
        /// added late.
        /// </summary>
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
