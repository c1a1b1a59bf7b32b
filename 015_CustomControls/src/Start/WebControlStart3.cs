/*
 * Renders an anchor whose link text is fixed and whose href is added in AddAttributesToRender.
 */
using System.Security.Permissions;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Start
{
    public class WebControlStart3 : WebControl
    {
        public WebControlStart3()
            : base(HtmlTextWriterTag.A)
        {
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.Write("Sample Site");
            base.RenderContents(writer);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            // This attribute is emitted on the opening tag together with the base attributes, such
            // as id and style.
            writer.AddAttribute(HtmlTextWriterAttribute.Href, "http://www.sample-site.example");
            base.AddAttributesToRender(writer);
        }
    }
}
