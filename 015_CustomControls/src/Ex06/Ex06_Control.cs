/*
 * Renders a span, chosen in the base constructor, containing a fixed text followed by whatever the
 * base writes for child controls.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Ex06 {
	public class Ex06_Control : WebControl {
		public Ex06_Control() : base(HtmlTextWriterTag.Span) {}

		protected override void RenderContents(HtmlTextWriter writer) {
			writer.Write("WebControl 시작!");
			base.RenderContents (writer);
		}
	}
}
