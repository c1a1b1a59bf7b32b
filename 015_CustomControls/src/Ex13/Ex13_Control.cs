/*
 * Renders a submit button named with UniqueID. When it submits the form, the framework matches
 * that name to this IPostBackEventHandler and calls RaisePostBackEvent, which ignores its argument
 * and raises Click.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace CustomControls.Ex13 {
	public class Ex13_Control : WebControl, IPostBackEventHandler	{
		public event EventHandler Click;

		public Ex13_Control() : base(HtmlTextWriterTag.Input) {}

		protected override void AddAttributesToRender(HtmlTextWriter writer) {
			writer.AddAttribute(HtmlTextWriterAttribute.Name, this.UniqueID);
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "submit");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, "IPostBackEventHandler 인터페이스 구현");
			base.AddAttributesToRender (writer);
		}

		public void RaisePostBackEvent(string eventArgument) => OnClick();
		
		protected void OnClick() {
			if(Click != null)
				Click(this, EventArgs.Empty);
		}
	}
}
