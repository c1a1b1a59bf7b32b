/*
 * Renders a ten-option select and an input box as one control, both posting under keys built from
 * UniqueID, and keeps SelectedIndex and Text in ViewState. LoadPostData reads both posted values,
 * records which one changed in the textChanged and indexChanged fields, and returns true if either
 * did. RaisePostDataChangedEvent then raises the matching events. The two fields carry state
 * between these two calls within one postback.
 */
using System;
using System.Web.UI;
using System.Collections.Specialized;

namespace CustomControls.Ex12 {
	public class Ex12_Control : Control, IPostBackDataHandler {
		public event EventHandler TextChanged;
		public event EventHandler IndexChanged;
		private bool textChanged;
		private bool indexChanged;

		public string Text {
			get {
				object _text = ViewState["text"]; 
				return (_text != null) ? (string) _text : string.Empty;
			}
			set { ViewState["text"] = value; }
		}

		public int SelectedIndex {
			get {
				object _index = ViewState["SelectedIndex"];
				// -1 means no index has been stored yet.
				return (_index != null) ? (int) _index : -1;
			}
			set { ViewState["SelectedIndex"] = value; }
		}

		public bool LoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			int newSelectedIndex = int.Parse(postCollection[postDataKey]);
			// The input's name is UniqueID plus ":Input", so its value is found under postDataKey
			// + ":Input".
			string ControlInputValue = postCollection[postDataKey +":Input"];

			// Resets both flags so a change seen on an earlier postback is not raised again.
			textChanged = indexChanged = false;

			// Skips only the case of no stored index with 0 posted, so keeping the first option is
			// not reported as a change. E.g. stored -1 and posted 0 is no change, while stored -1
			// and posted 4 sets indexChanged.
			if(this.SelectedIndex != -1 || newSelectedIndex != 0)
				if(newSelectedIndex != this.SelectedIndex) {
					SelectedIndex = newSelectedIndex;
					indexChanged = true;
				}

			if(Text != ControlInputValue) {
				Text = ControlInputValue;
				textChanged = true;
			}

			return (indexChanged || textChanged);
		}

		public void RaisePostDataChangedEvent()
		{
			if(textChanged) {
				if(TextChanged != null)
					TextChanged (this, EventArgs.Empty);
			}

			if(indexChanged) {
				if(IndexChanged != null)
					IndexChanged (this, EventArgs.Empty);
			}
		}
		
		protected override void Render(HtmlTextWriter writer) {
			// 두 개의 컨트롤을 렌더링한다.
			writer.Write("Select 컨트롤 : ");
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID);
			writer.RenderBeginTag(HtmlTextWriterTag.Select);
			
			for(int i = 0; i < 10; i++) {
				// Marks the stored option as selected; with -1 none is marked.
				if(this.SelectedIndex == i)
					writer.AddAttribute(HtmlTextWriterAttribute.Selected, null);

				writer.AddAttribute(HtmlTextWriterAttribute.Value, i.ToString());
				writer.RenderBeginTag(HtmlTextWriterTag.Option);
				writer.Write(i +"번째 아이템");
				writer.RenderEndTag();
				writer.WriteLine();
			}

			writer.RenderEndTag();

			writer.Write("<br>");

			writer.Write("Input 컨트롤 : ");
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID + ":Input");
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "input");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, this.Text);
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();
		}
	}
}
