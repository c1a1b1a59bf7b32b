/*
 * Writes a fixed heading string straight to the output during rendering, with no tag or attribute
 * handling.
 */
using System.Web;
using System.Web.UI;

namespace CustomControls.Start
{
    public class HelloControl : Control
    {
        public HelloControl()
        {

        }

        protected override void Render(HtmlTextWriter writer)
        {
             writer.Write("<h3>서버 컨트롤 만들기 시작!</h3>");
        }
    }
}
