/*
 * Writes its Text property verbatim, then writes the same text input three times using three
 * HtmlTextWriter techniques. These are a hand-built string, WriteBeginTag with WriteAttribute, and
 * AddAttribute followed by RenderBeginTag. All three carry the same name, id and value, so the
 * output shows equivalent markup.
 */
using System;
using System.Web.UI;
using System.ComponentModel;

namespace CustomControls.Ex02 {

	[DefaultProperty("Text")]
	[ToolboxData("<{0}:Ex02_Control Text=\"<h3>서버 컨트롤 만들기 시작!<h3>\" runat=server></{0}:Ex02_Control>")]
	public class Ex02_Control : Control {

		private string text;

		[Bindable(true)]
		[DefaultValue("<h3>서버 컨트롤 만들기 시작!<h3>")]
		[Category("Appearance")]
		public string Text {
			get { return text; }
			set { text = value; }
		}

		protected override void Render(HtmlTextWriter writer) {
			// Text is written without encoding, so HTML in it, such as the default heading, is
			// rendered as markup.
			writer.Write(Text);

			string val = "문자열";
				
			// 첫번째 방식
			writer.Write("<input name=\""+ UniqueID +"\" id=\""
				+ ClientID +"\" type=\"text\" value=\""+ val +"\" />");

			// 두번째 방식
			writer.WriteBeginTag("input");
			writer.WriteAttribute("name", UniqueID);
			writer.WriteAttribute("id", ClientID);
			writer.WriteAttribute("type", "text");
			writer.WriteAttribute("value", val);
			// WriteBeginTag leaves the tag open; this writes its closing bracket, and no end tag
			// follows.
			writer.Write(HtmlTextWriter.TagRightChar);

			// 세번째 방식
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID);
			writer.AddAttribute(HtmlTextWriterAttribute.Id, this.ClientID);
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, val);
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			// RenderEndTag closes the input begun by RenderBeginTag with the attributes queued
			// just before it.
			writer.RenderEndTag();
		}
	}
}
