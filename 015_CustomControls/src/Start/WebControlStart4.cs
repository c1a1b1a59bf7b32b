/*
 * Renders a select list of five fixed options and attaches an onchange script that shows the
 * chosen option's value.
 */
using System.Security.Permissions;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Start
{
    public class WebControlStart4 : WebControl
    {
        public WebControlStart4()
            : base(HtmlTextWriterTag.Select)
        {
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            // i runs from 1 to 5, so the options carry values "1" through "5"; the value attribute
            // is queued before each option tag opens.
            for (int i = 1; i < 6; i++)
            {
                writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString());
                writer.RenderBeginTag(HtmlTextWriterTag.Option);
                writer.Write(i + "번째 항목");
                writer.RenderEndTag();
                // Each option goes on its own line of output.
                writer.WriteLine();
            }
            base.RenderContents(writer);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            writer.AddAttribute(HtmlTextWriterAttribute.Onchange, "alert('선택된 값 : ' + this.options[this.selectedIndex].value)");
            base.AddAttributesToRender(writer);
        }
    }
}
