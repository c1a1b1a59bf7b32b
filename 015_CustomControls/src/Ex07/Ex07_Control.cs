/*
 * Wraps each rendering stage in bracketed marker text to show how WebControl nests them. Render
 * calls RenderBeginTag, RenderContents and RenderEndTag in that order, so the markers surround the
 * span's opening tag, its content and its closing tag.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Ex07 {
	public class Ex07_Control : WebControl {
		public Ex07_Control() : base(HtmlTextWriterTag.Span) {}

		protected override void RenderContents(HtmlTextWriter writer) {
			// Child controls are written before the marker text here.
			base.RenderContents (writer);
			writer.Write("[내용 문자열]");
			writer.WriteLine();
		}

		public override void RenderBeginTag(HtmlTextWriter writer) {
			writer.Write("[여는 태그 시작]");
			base.RenderBeginTag(writer);
			writer.Write("[여는 태그 끝]");
			writer.WriteLine();
		}

		public override void RenderEndTag(HtmlTextWriter writer) {
			writer.Write("[닫는 태그 시작]");
			base.RenderEndTag(writer);
			writer.Write("[닫는 태그 끝]");
			writer.WriteLine();
		}

		protected override void Render(HtmlTextWriter writer) {
			writer.Write("[렌더링 시작]");
			writer.WriteLine();
			base.Render (writer);
			writer.Write("[렌더링 끝]");
		}
	}
}
