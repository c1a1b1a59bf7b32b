/*
 * Builds an HTML list in Label1 on each page load by walking an ArrayList and then a Queue, each
 * holding four strings. Each collection is walked twice, once with an explicit IEnumerator loop
 * and once with foreach, and both produce the same order.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter04.Ex01 
{
	public class Chap04_Ex01 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			ArrayList alNames = new ArrayList();
			alNames.Add("영희");
			alNames.Add("철이");
			alNames.Add("숙이");
			alNames.Add("똘이");

			// IEnumerator 사용
			Label1.Text += "ArrayList(IEnumerator 사용) : <br>";
			// The enumerator starts before the first element, so MoveNext must return true before
			// Current is read; the loop ends after the fourth item.
			IEnumerator enm = alNames.GetEnumerator();
			enm.Reset();
			while(enm.MoveNext())
			{
				// Current is typed object, so this cast throws InvalidCastException if a
				// non-string is ever added.
				string outStr = (string) enm.Current;
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";
			}

			// foreach 사용
			Label1.Text +=  "<br>ArrayList(foreach 사용) : <br>";
			foreach(string outStr in alNames)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	
		
			Queue qu = new Queue();
			qu.Enqueue("하나");
			qu.Enqueue("둘");
			qu.Enqueue("셋");
			qu.Enqueue("넷");

			// IEnumerator 사용
			Label1.Text +=  "<br>Queue(IEnumerator 사용) : <br>";
			// A Queue enumerates front to back in enqueue order without removing anything, so the
			// foreach below still sees all four items.
			enm = qu.GetEnumerator();
			enm.Reset();
			while(enm.MoveNext())
			{
				string outStr = (string) enm.Current;
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";
			}

			// foreach 사용
			Label1.Text +=  "<br>Queue(foreach 사용) : <br>";
			foreach(string outStr in qu)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	
		}

		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent attaches Page_Load to the Load event, which is raised after Init, so
		/// Page_Load runs on each request.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메소드입니다.
		/// 이 메소드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}
}
