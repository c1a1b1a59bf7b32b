/*
 * Builds a roster in Label1 from four position lists, then merges them into one list to show
 * ArrayList search, sort, membership, removal and insertion. Each list is printed right after it
 * changes. alAll receives the elements of the position lists through AddRange, so the later edits
 * to alMF and alFW do not reach alAll.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter04.Ex02 
{
	public class Chap04_Ex02 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			ArrayList alGK		= new ArrayList();
			ArrayList alDK		= new ArrayList();
			ArrayList alMF		= new ArrayList();
			ArrayList alFW		= new ArrayList();
			ArrayList alAll	= new ArrayList();

			Label1.Text += "선수명단<br><br>";

			alGK.Add("이운재");
			Label1.Text +=  "골키퍼 : <br>";
			foreach(string outStr in alGK)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	

			alDK.Add("홍명보");
			alDK.Add("김태영");
			Label1.Text +=  "<br>수비수 : <br>";
			foreach(string outStr in alDK)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";

			alMF.Add("유상철");
			alMF.Add("박지성");
			Label1.Text +=  "<br>미드필더 : <br>";
			foreach(string outStr in alMF)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";

			alFW.Add("안정환");
			alFW.Add("이천수");
			Label1.Text +=  "<br>공격수 : <br>";
			foreach(string outStr in alFW)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";

			// AddRange appends in call order: the keeper goes to index 0, the defenders to 1–2,
			// the midfielders to 3–4 and the forwards to 5–6.
			alAll.AddRange(alGK);
			alAll.AddRange(alDK);
			alAll.AddRange(alMF);
			alAll.AddRange(alFW);

			Label1.Text +=  "<br>모든 선수(정렬 안함) : <br>";
			foreach(string outStr in alAll)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	
			
			// IndexOf scans the unsorted list. The name searched was the second midfielder added,
			// at index 4, so the text shows 5 as a one-based position.
			int pos = alAll.IndexOf("박지성");
			Label1.Text += "<br>" + "박지성은 ArrayList에서 " + (pos + 1) + "번째<br>";

			// BinarySearch below depends on this sort; on an unsorted list its result is not
			// meaningful.
			alAll.Sort();

			Label1.Text +=  "<br>모든 선수(정렬 함) : <br>";
			foreach(string outStr in alAll)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	
			
			// BinarySearch returns the index in sorted order, or a negative number when the value
			// is absent, which pos + 1 would print as zero or less.
			pos = alAll.BinarySearch("박지성");
			Label1.Text += "<br>" + "박지성은 ArrayList에서 " + (pos + 1) + "번째<br>";
			
			// This name is never added to any list, so the else branch runs.
			if(alAll.Contains("조성진"))
				Label1.Text += "<br>조성진은 선수임<br>";
			else
				Label1.Text += "<br>조성진은 선수 아님<br>";

			// Remove does nothing when the value is absent, as it is here, so the midfield list
			// prints unchanged.
			alMF.Remove("송종국");

			Label1.Text +=  "<br>미드필더 중에서 골 넣은 선수들 :<br>";
			foreach(string outStr in alMF)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	

			// RemoveAt(1) drops the second forward and leaves one; an index at or past Count would
			// throw ArgumentOutOfRangeException.
			alFW.RemoveAt(1);

			Label1.Text +=  "<br>전방 공격수 중에서 골 넣은 선수들 :<br>";
			foreach(string outStr in alFW)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	
			
			// Inserting at 0 shifts the remaining forward to index 1.
			alFW.Insert(0, "황선홍");

			Label1.Text +=  "<br>Insert메소드로 전방 공격수 추가 :<br>";
			foreach(string outStr in alFW)
				Label1.Text += "&nbsp;&nbsp;" + outStr + "<br>";	
			
			// alAll still holds seven entries, so index 4 is the fifth name in sorted order.
			string someone = alAll[4].ToString();

			Label1.Text += "<br>alAll[4] : " + someone + "<br>";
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
