/*
 * Shows where each render hook writes: Render wraps the whole element and RenderContents fills it.
 * The output order is before-text, span start, inner text, children, span end, after-text.
 */
using System;
using System.Security.Permissions;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Start
{
    public class WebControlStart2 : WebControl
    {
        public WebControlStart2()
            : base(HtmlTextWriterTag.Span)
        {
        }

        protected override void Render(HtmlTextWriter output)
        {
            output.Write("태그 앞에 출력!");
            base.Render(output);
            output.Write("태그 뒤에 출력!");
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.Write("태그 안에 출력!");
            base.RenderContents(writer);
        }
    }
}
