/*
 * Lists the page's controls two levels deep into Label2 during Load, giving each one's client ID
 * and type name, and for literal controls also shows their raw text in red beneath the line; the
 * total of listed controls ends the output.
 */
namespace Chapter02.Ex04
{
	public class Char02_04 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label2;

		private void Page_Load(object sender, System.EventArgs e)
		{
			int cnt = 0;

			for(int i=0; i<Page.Controls.Count; i++)
			{
				System.Web.UI.Control ctrl = Page.Controls[i];
				string Literal = "";
				if(ctrl is System.Web.UI.LiteralControl)
					Literal = "<br><font color='red' >" + Server.HtmlEncode(((System.Web.UI.LiteralControl)ctrl).Text).Replace("\n", "<br>") + "</font>";
				Label2.Text += ctrl.ClientID + "&nbsp;&nbsp;&nbsp;&nbsp;" + ctrl.ToString() + Literal + "<br>";

				if(ctrl.Controls.Count > 0)
				{
					for(int j=0; j<ctrl.Controls.Count; j++)
					{
						System.Web.UI.Control child = ctrl.Controls[j];
						Literal = "";
						if(child is System.Web.UI.LiteralControl)
							Literal = "<br><font color='red' >" + Server.HtmlEncode(((System.Web.UI.LiteralControl)child).Text).Replace("\n", "<br>") + "</font>";
						Label2.Text += "&nbsp;&nbsp;&nbsp;&nbsp;" + child.ClientID + "&nbsp;&nbsp;&nbsp;&nbsp;" + child.ToString() + Literal + "<br>";
					}

					cnt += ctrl.Controls.Count;
				}
			}

			cnt += Page.Controls.Count;
			Label2.Text += "<br>__PAGE 컨트롤에 포함된 컨트롤 수 : " + cnt + "<br>";

		}

		override protected void OnInit(System.EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}
		
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
	}
}
