/*
 * Renders a span, chosen by passing the tag to the WebControl constructor, that holds a fixed text
 * followed by any child controls.
 */
using System;
using System.Security.Permissions;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Start
{
    public class WebControlStart1 : WebControl
    {
        public WebControlStart1()
            : base(HtmlTextWriterTag.Span)
        {
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            writer.Write("WebControl 시작!");
            base.RenderContents(writer);
        }
    }
}
