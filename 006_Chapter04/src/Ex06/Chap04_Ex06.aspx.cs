/*
 * On a Button1 click, compiles the pattern from txtExpr and lists every match in txtString with
 * its zero-based position. The list is shown twice, once from a MatchCollection and once by
 * chaining Match and NextMatch, and both give the same sequence. An invalid pattern and an input
 * with no match each get a single message.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text.RegularExpressions;

namespace Chapter04.Ex06 
{
	public class Chap04_Ex06 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox txtExpr;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.TextBox txtString;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.WebControls.Label Label1;

		protected override void OnInit(EventArgs e)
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
			this.Button1.Click += new System.EventHandler(this.Button1_Click);

		}

		private void Button1_Click(object sender, System.EventArgs e)
		{
			Regex r;
			try
			{
				r = new Regex(txtExpr.Text);
			}
			catch(ArgumentException)
			{
				Label1.Text = "올바르지 않은 정규식 패턴입니다.";
				return;
			}
			// Matches returns non-overlapping matches from left to right; for example, the pattern
			// a. on abcab gives ab at 0 and ab at 3. Reading Count runs the whole search.
			MatchCollection mc = r.Matches(txtString.Text);
			
			if(mc.Count > 0)
			{
				Label1.Text = "검색된 문자열 리스트(MatchCollection)<br>";
				// Matched text is HTML-encoded because Label1 renders its Text as HTML.
				foreach(Match m in mc)
					Label1.Text += "&nbsp;&nbsp;위치:" + m.Index + "&nbsp;&nbsp;&nbsp;검색된문자열:" + HttpUtility.HtmlEncode(m.Value) + "<br>";

				Label1.Text +=  "<br>검색된 문자열 리스트(NextMatch)<br>";
				// mt.Success becomes false once no further match exists, which ends the loop.
				for(Match mt=r.Match(txtString.Text); mt.Success; mt = mt.NextMatch())
					Label1.Text += "&nbsp;&nbsp;위치:" + mt.Index + "&nbsp;&nbsp;&nbsp;검색된문자열:" + HttpUtility.HtmlEncode(mt.Value) + "<br>";
			}
			else
				Label1.Text = "정규식 패턴과 일치하지안는 문자열입니다.";
		}
	}
}
