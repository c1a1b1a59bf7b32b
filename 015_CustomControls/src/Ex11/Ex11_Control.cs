/*
 * A single input element whose Text is kept in ViewState. On postback LoadPostData compares the
 * posted value with the stored Text; when they differ, it stores the new value and returns true.
 * That return makes the framework call RaisePostDataChangedEvent, which raises TextChanged.
 */
using System;
using System.Collections.Specialized;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Ex11 {
	public class Ex11_Control : WebControl, IPostBackDataHandler {
		public event EventHandler TextChanged;

		public string Text {
			get {
				object _text = this.ViewState["text"];
				// A missing entry reads as an empty string rather than null.
				return (_text != null) ? (string) _text : string.Empty;
			}
			set {
				this.ViewState["text"] = value;
			}
		}

		public Ex11_Control() : base(HtmlTextWriterTag.Input) {}

		public bool LoadPostData(string postDataKey, 
			NameValueCollection postCollection) {
			string controlRendering = postCollection[postDataKey];

			// E.g. stored "abc" and posted "abd": Text becomes "abd", and TextChanged fires later
			// in the postback.
			if(Text != controlRendering) {
				Text = controlRendering;
				return true;
			}

			return false;
		}

		public void RaisePostDataChangedEvent() {
			if(TextChanged != null)
				TextChanged(this, EventArgs.Empty);
		}

		protected override void AddAttributesToRender(HtmlTextWriter writer) {
			// The name is UniqueID, so the posted value comes back under postDataKey.
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID);
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "input");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, this.Text);
			base.AddAttributesToRender (writer);
		}
	}
}
