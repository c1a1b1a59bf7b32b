/*
 * Lists the page's controls two levels deep into Label2 during Load, each line giving client ID
 * and type name with children indented under their parent, then reports how many controls were
 * listed.
 */
namespace Chapter02.Ex03
{
	public class Char02_03 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label2;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			int cnt = 0;

			for(int i=0; i<Page.Controls.Count; i++)
			{
				System.Web.UI.Control ctrl = Page.Controls[i];
				Label2.Text += ctrl.ClientID + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + ctrl.ToString() + "<br>";

				if(ctrl.Controls.Count > 0)
				{
					for(int j=0; j<ctrl.Controls.Count; j++)
					{
						System.Web.UI.Control child = ctrl.Controls[j];
						Label2.Text += "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + child.ClientID + "&nbsp;&nbsp;&nbsp;&nbsp;" + child.ToString() + "<br>";
					}

					cnt += ctrl.Controls.Count;
				}
			}

			// Top-level controls are added to the count last, and grandchildren are never counted,
			// so three top-level controls with five children in one of them give 8.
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
