/*
 * Contrasts LIFO and FIFO order on each page load. It pushes the strings 1 to 5 onto a Stack and
 * enqueues them into a Queue, listing each collection before and after removing all five.
 * DisplayList reads a collection without changing it, so each before-list shows the order that
 * removal will follow and each after-list is empty.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter04.Ex04 
{
	public class Chap04_Ex04 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label lblStack;
		protected System.Web.UI.WebControls.Label lblQueue;

		private void Page_Load(object sender, System.EventArgs e)
		{
			lblStack.Text += "Stack에 Push : <br>";
			Stack st = new Stack();
			// Values are stored through ToString, so Pop and Dequeue return strings.
			for(int i=1; i<=5; i++)
			{
				st.Push(i.ToString());
				lblStack.Text += "&nbsp;&nbsp;" + i + "<br>";
			}
			
			lblStack.Text += "<br>Stack에 저장된 데이타 리스트(Pop 호출 전) : <br>";
			// A Stack enumerates from the top, so this prints 5, 4, 3, 2, 1.
			DisplayList(st, lblStack);

			lblStack.Text += "<br>Stack에서 Pop : <br>";
			// Five pops match the five pushes; a sixth would throw InvalidOperationException on
			// the empty stack.
			for(int i=1; i<=5; i++)
			{
				lblStack.Text += "&nbsp;&nbsp;" + st.Pop() + "<br>";
			}

			lblStack.Text += "<br>Stack에 저장된 데이타 리스트(Pop 호출 후) : <br>";
			DisplayList(st, lblStack);

			lblQueue.Text += "<br>Queue에 Enqueue : <br>";
			Queue qu = new Queue();
			for(int i=1; i<=5; i++)
			{
				qu.Enqueue(i.ToString());
				lblQueue.Text += "&nbsp;&nbsp;" + i + "<br>";
			}
			
			lblQueue.Text += "<br>Queue에 저장된 데이타 리스트(Dequeue 호출 전) : <br>";
			// A Queue enumerates front to back, so this prints 1 through 5.
			DisplayList(qu, lblQueue);

			lblQueue.Text += "<br>Queue에서 Dequeue : <br>";
			for(int i=1; i<=5; i++)
			{
				lblQueue.Text += "&nbsp;&nbsp;" + qu.Dequeue() + "<br>";
			}

			lblQueue.Text += "<br>Queue에 저장된 데이타 리스트(Dequeue 호출 후) : <br>";
			DisplayList(qu, lblQueue);
		}

		/// <summary>
		/// Static and given its target label, so one helper can fill either lblStack or lblQueue;
		/// an empty collection appends nothing.
		/// </summary>
		public static void DisplayList(IEnumerable coll, Label label)
		{
			IEnumerator enumerator = coll.GetEnumerator();
			while(enumerator.MoveNext())
				label.Text += "&nbsp;&nbsp;" + enumerator.Current + "<br>";
		}

		#region Web Form Designer generated code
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
