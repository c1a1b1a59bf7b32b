/*
 * Renders the Text value inside a span that carries fixed inline styles, a tooltip and a
 * client-side click alert.
 */
using System;
using System.Web.UI;

namespace CustomControls.Start
{
    public class ControlStart2 : Control
    {
        private string text;

        public string Text
        {
            get { return text; }
            set { text = value; }
        }

        protected override void Render(HtmlTextWriter writer)
        {
             // Queued style and attribute calls only apply to the next RenderBeginTag, so all four
             // must come before the span is opened.
             writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, "25");
             writer.AddStyleAttribute(HtmlTextWriterStyle.Color, "yellow");
             writer.AddAttribute(HtmlTextWriterAttribute.Onclick, "alert('ControlStart2 Click!')");
             writer.AddAttribute(HtmlTextWriterAttribute.Title, "이 링크는...?");
             writer.RenderBeginTag(HtmlTextWriterTag.Span);
             writer.Write(text);
             writer.RenderEndTag();
        }
    }
}
