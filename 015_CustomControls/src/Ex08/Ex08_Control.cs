/*
 * Renders an anchor with fixed link text and adds its href in AddAttributesToRender.
 */
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Ex08 {
	public class Ex08_Control : WebControl {
		public Ex08_Control() : base(HtmlTextWriterTag.A) {}

		protected override void RenderContents(HtmlTextWriter writer) {
			writer.Write("Sample Site");
			base.RenderContents (writer);
		}

		protected override void AddAttributesToRender(HtmlTextWriter writer) {
			writer.AddAttribute(HtmlTextWriterAttribute.Href, "http://www.samplesite.example");
			// The base then queues the usual WebControl attributes, such as id and style, on the
			// same tag.
			base.AddAttributesToRender (writer);
		}
	}
}
