/*
 * Maps name keys to position codes in a Hashtable on each page load and prints lookups and a full
 * listing into Label1. It then removes two keys, lists the table again and checks membership
 * again. DisplayHashtableList appends one line per entry and serves both listings.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter04.Ex03 
{
	public class Chap04_Ex03 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			Hashtable htPosition = new Hashtable();

			Label1.Text += "선수별 포지션<br><br>";

			// Add throws ArgumentException if the key already exists. The indexer setter used
			// below instead adds a new key or replaces the value of an existing one.
			htPosition.Add("홍명보", "DK");
			htPosition.Add("김태영", "MF");
			htPosition["박지성"] = "MF";
			htPosition["유상철"] = "MF";
			htPosition["김태영"] = "DK";	// Key에 해당하는 Value를 갱신(MF->DK)

			// For a missing key the indexer returns null, which concatenates as nothing.
			Label1.Text += "홍명보 : " + htPosition["홍명보"] + "<br>";
			Label1.Text += "김태영 : " + htPosition["김태영"] + "<br>";
			Label1.Text += "박지성 : " + htPosition["박지성"] + "<br>";
			Label1.Text += "유상철 : " + htPosition["유상철"] + "<br>";
			Label1.Text +=  "<br>IDictionaryEnumerator 로 검색 : <br>";
			// Hashtable enumeration follows its hash buckets rather than insertion order, so the
			// entries can print in a different order than they were added.
			DisplayHashtableList(htPosition);

			// Contains checks keys only.
			if(htPosition.Contains("홍명보"))
				Label1.Text += "<br>선수 중에 홍명보 선수가 포함되 있음.<br>";
			else
				Label1.Text += "<br>선수 중에 홍명보 선수가 없음.<br>";

			// Remove on an absent key does nothing. After these two removals, two entries remain
			// and the second membership check takes the else branch.
			htPosition.Remove("홍명보");
			htPosition.Remove("박지성");

			Label1.Text +=  "<br>두 선수 삭제 후 IDictionaryEnumerator 로 검색 : <br>";

			DisplayHashtableList(htPosition);

			if(htPosition.Contains("홍명보"))
				Label1.Text += "<br>선수 중에 홍명보 선수가 포함되 있음.<br>";
			else
				Label1.Text += "<br>선수 중에 홍명보 선수가 없음.<br>";
		}

		private void DisplayHashtableList(Hashtable hashTable)
		{
			// Key and Value are valid only after MoveNext has returned true.
			IDictionaryEnumerator inum = hashTable.GetEnumerator();
			
			while(inum.MoveNext())
				Label1.Text += "&nbsp;&nbsp;[Key : " + inum.Key + "]  [Value : " + inum.Value + "]<br>";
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
