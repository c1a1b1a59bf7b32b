/*
 * Writes a fixed heading as the control's whole output, with no attributes or state.
 */
using System.Web.UI;

namespace CustomControls.Start {
	public class ControlStart1 : Control {
		protected override void Render(HtmlTextWriter writer) {
			writer.Write("<h3>서버 컨트롤 만들기 시작!</h3>");
		}
	}
}
