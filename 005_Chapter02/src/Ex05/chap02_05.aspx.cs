/*
 * Builds the page's control tree in code during Load: a literal with the document head, a form,
 * and a literal with the closing tags, where the form holds two labels separated by table-markup
 * literals. It then lists that tree two levels deep into Label2, with literal text shown in red,
 * and appends the number of listed controls.
 */
namespace Chapter02.Ex05
{
	public class Char02_05 : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			string hStr1 = @"
<!DOCTYPE HTML PUBLIC ""-//W3C//DTD HTML 4.0 Transitional//EN"" >
<HTML>
<HEAD>
<title>Char02_05</title>
</HEAD>
<body>
			";

			string hStr2 = @"
<table> 
<tr> 
<td> 
			";

			string hStr3 = @"
</td> 
</tr> 
</table> 
<br> 
			";

			string hStr4 = @"
			";

			string hStr5 = @"
</body> 
</HTML> 
			";

			// WebControls
			System.Web.UI.HtmlControls.HtmlForm form1 = new System.Web.UI.HtmlControls.HtmlForm();
			// These labels are locals, not page fields; only the form's Controls collection ties
			// them to the page.
			System.Web.UI.WebControls.Label Label1 = new System.Web.UI.WebControls.Label();
			System.Web.UI.WebControls.Label Label2 = new System.Web.UI.WebControls.Label();

			form1.ID = "Char02_05";
			Label1.ID = "Label1";
			Label2.ID = "Label2";
			Label1.Text = "ASP.NET의 출력";

			// Controls render in the order added, so the literals wrap Label1 in a table cell and
			// place Label2 after it.
			form1.Controls.Add(new System.Web.UI.LiteralControl(hStr2));
			form1.Controls.Add(Label1);
			form1.Controls.Add(new System.Web.UI.LiteralControl(hStr3));
			form1.Controls.Add(Label2);
			form1.Controls.Add(new System.Web.UI.LiteralControl(hStr4));

			Page.Controls.Add(new System.Web.UI.LiteralControl(hStr1));
			Page.Controls.Add(form1);
			Page.Controls.Add(new System.Web.UI.LiteralControl(hStr5));
										  

			int cnt = 0;

			// Label2 sits inside the listed tree while its text grows. With only the three added
			// top-level controls, the form's five children make the count 8.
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
