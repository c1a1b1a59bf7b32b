/*
 * On a Button1 click, compiles the pattern typed in txtExpr and reports in Label1 either that it
 * matches somewhere in txtString or that the pattern is invalid.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text.RegularExpressions;

namespace Chapter04.Ex05 
{
	public class Chap04_Ex05 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox txtExpr;
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.TextBox txtString;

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
			Regex regEx;
			try
			{
				// The Regex constructor throws ArgumentException for a malformed pattern; the
				// handler then shows an error message and returns before any matching.
				regEx = new Regex(txtExpr.Text);
			}
			catch(ArgumentException)
			{
				Label1.Text = "올바르지 않은 정규식 패턴입니다.";
				return;
			}
			// Match finds the first match anywhere in the input unless the pattern is anchored;
			// for example, \d+ against ab12 succeeds at index 2.
			Match match = regEx.Match(txtString.Text);

			if(match.Success)
				Label1.Text = "정규식 패턴과 일치하는 문자열입니다.";
			else
				Label1.Text = "정규식 패턴과 일치하지안는 문자열입니다.";
		}
	}
}
