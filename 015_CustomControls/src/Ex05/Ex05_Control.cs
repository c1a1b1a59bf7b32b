/*
 * Renders Text inside a div whose inline style comes from the font properties. Each property adds
 * a style entry only when it differs from its default, so a control with none of them set emits a
 * bare div.
 */
using System.Web.UI;
using System.Drawing;
using System.Web.UI.WebControls;

namespace CustomControls.Ex05 {
	public class Ex05_Control : Control {

		private string text;
		private bool fontBold;
		private bool fontItlic;
		private FontSize fontSize;
		private Color fontColor;

		public string Text {
			get { return text; }
			set { text = value; }
		}

		public bool FontBold {
			get { return fontBold; }
			set { fontBold = value; }
		}

		public bool FontItlic {
			get { return fontItlic; }
			set { fontItlic = value; }
		}

		public System.Web.UI.WebControls.FontSize FontSize {
			get { return fontSize; }
			set { fontSize = value; }
		}

		public Color FontColor {
			get { return fontColor; }
			set { fontColor = value; }
		}

		protected override void Render(HtmlTextWriter writer) {

			if(fontBold)
				writer.AddStyleAttribute(HtmlTextWriterStyle.FontWeight, "bold");

			if(fontItlic)
				writer.AddStyleAttribute(HtmlTextWriterStyle.FontStyle, "italic");

			// The FontSize value is wrapped in a FontUnit so it is written as a CSS font-size
			// string.
			if(fontSize != FontSize.NotSet)
				writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, new FontUnit(fontSize).ToString());

			// An unset Color field is Color.Empty, so no color is written; ColorTranslator.ToHtml
			// turns a set color into its HTML form.
			if(!fontColor.IsEmpty)
				writer.AddStyleAttribute(HtmlTextWriterStyle.Color, 
					System.Drawing.ColorTranslator.ToHtml(fontColor));

			// RenderBeginTag consumes the style attributes queued above and attaches them to this
			// div.
			writer.RenderBeginTag(HtmlTextWriterTag.Div);
			writer.Write(text);
			writer.RenderEndTag();
		}
	}
}
