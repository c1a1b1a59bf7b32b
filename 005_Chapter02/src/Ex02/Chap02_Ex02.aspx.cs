/*
 * Lists the page's direct child controls into Label2 during Load, one HTML line per control with
 * its client ID and type name, then appends how many there are; nested controls are not visited.
 */
namespace Chapter02.Ex02
{
	public class Chap02_Ex02 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.Label Label1;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			for(int i=0; i<Page.Controls.Count; i++)
			{
				System.Web.UI.Control ctrl = Page.Controls[i];
				Label2.Text += ctrl.ClientID + "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" + ctrl.ToString() + "<br>";
			}
			Label2.Text += "<br>__PAGE 컨트롤에 포함된 컨트롤 수 : " + Page.Controls.Count.ToString() + "<br>";
		}

		#region 웹 폼 디자이너에서 생성한 코드
		override protected void OnInit(System.EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}
		
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
