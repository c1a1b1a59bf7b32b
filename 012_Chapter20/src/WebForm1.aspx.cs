/*
 * Centers the text of Label1 both horizontally and vertically through inline CSS on every request.
 */
#define DEBUG
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
	
namespace Chapter20 {
    public class WebForm1 : System.Web.UI.Page {
		protected System.Web.UI.WebControls.Label Label1;

		private void Page_Load(object sender, System.EventArgs e) {
			// The Style collection writes these entries as inline CSS on the rendered element.
			Label1.Style["vertical-align"]="middle";
			Label1.Style["text-align"]="center";
		}
		protected override void OnInit(EventArgs e) {
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent() {    
			this.Load+=new EventHandler(this.Page_Load);
		}
    }
}
