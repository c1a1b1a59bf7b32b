/*
 * Passes every rendering step straight to WebControl, which shows the order it uses: Render calls
 * RenderBeginTag, which adds attributes through AddAttributesToRender, then RenderContents, then
 * RenderEndTag.
 */
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Start
{
	/// <summary>
	/// The ToolboxData format fills {0} with the tag prefix registered for this assembly when the
	/// control is dropped onto a page.
	/// </summary>
	[DefaultProperty("Text")]
	[ToolboxData("<{0}:HelloWebControl runat=server></{0}:HelloWebControl>")]
	public class HelloWebControl : System.Web.UI.WebControls.WebControl
	{
        private string text;

        [Bindable(true)]
        [Category("Appearance")]
        [DefaultValue("")]
        public string Text
        {
            get { return text; }
            set { text = value; }
        }

        protected override void Render(HtmlTextWriter output)
        {
            base.Render(output);
        }

        /// <summary>
        /// The base writes only the child controls here.
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            base.RenderContents(writer);
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
        }

        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            base.RenderBeginTag(writer);
        }

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            base.RenderEndTag(writer);
        }
	}
}
