/*
 * Renders Text in a span whose inline style is built from four optional font settings. Each
 * setting adds a style entry only when it differs from its default, so an unconfigured control
 * emits a bare span.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Drawing;

namespace CustomControls.Start
{
	public class ControlStart3 : Control
	{
		/// <summary>
		/// 출력될 문자열
		/// </summary>
		private string text;

		/// <summary>
		/// 폰트의 굵기를 결정
		/// </summary>
		private bool fontBold;

		/// <summary>
		/// 폰트의 기울어짐을 결정
		/// </summary>
		private bool fontItlic;

		/// <summary>
		/// 폰트의 크기
		/// </summary>
		private FontSize fontSize;

		/// <summary>
		/// 폰트의 색상
		/// </summary>
		private Color fontColor;

		public string Text
		{
			get { return text; }
			set { text = value; }
		}

		public bool FontBold
		{
			get { return fontBold; }
			set { fontBold = value; }
		}

		public bool FontItlic
		{
			get { return fontItlic; }
			set { fontItlic = value; }
		}

		public FontSize FontSize
		{
			get { return fontSize; }
			set { fontSize = value; }
		}

		public Color FontColor
		{
			get { return fontColor; }
			set { fontColor = value; }
		}

		protected override void Render(HtmlTextWriter writer)
		{
			// Defaults add nothing: false flags are skipped, fontSize starts as FontSize.NotSet,
			// and an unassigned Color is empty.
			if (fontBold)
				writer.AddStyleAttribute(HtmlTextWriterStyle.FontWeight, "bold");
			if (fontItlic)
				writer.AddStyleAttribute(HtmlTextWriterStyle.FontStyle, "italic");
			if (fontSize != FontSize.NotSet)
				writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, new FontUnit(fontSize).ToString());
			// ColorTranslator.ToHtml turns the color into an HTML value, for example
			// Color.FromArgb(255, 0, 0) becomes "#FF0000".
			if (!fontColor.IsEmpty)
				writer.AddStyleAttribute(HtmlTextWriterStyle.Color,
					ColorTranslator.ToHtml(fontColor));

			writer.RenderBeginTag(HtmlTextWriterTag.Span);
			writer.Write(text);
			writer.RenderEndTag();
		}
	}
}
