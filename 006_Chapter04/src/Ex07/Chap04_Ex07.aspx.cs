/*
 * Builds the page from the template file Skin.skn on every request. It reads the file, finds
 * tokens written in double braces, and fills PlaceHolder1 with literal text for the parts around
 * tokens and with controls for the tokens themselves. skinLoad creates the button, textbox and
 * label first, so SetupEachControl can place them as tokens are met. A click on the button copies
 * the textbox text into the label.
 */
using System;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text.RegularExpressions;
using System.IO;

namespace Chapter04.Ex07 
{
	public class Chap04_Ex07 : System.Web.UI.Page
	{
		/// <summary>
		/// Each token is compared whole, braces included, against the match text in
		/// SetupEachControl.
		/// </summary>
		private const string BUTTON		= @"{{버튼}}";
		private const string TEXTBOX	= @"{{텍스트박스}}";
		private const string LABEL		= @"{{레이블}}";
		private const string DATE		= @"{{날짜}}";

		protected System.Web.UI.WebControls.PlaceHolder PlaceHolder1;

		private Button		_btnOk;
		private TextBox		_txtInput;
		private Label		_lblLabel;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// This also runs on postbacks, because dynamically added controls must be re-created
			// and re-added in the same order on each request for the click and the posted textbox
			// text to reach them.
			skinLoad();
		}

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
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void skinLoad()
		{
			// 자식 컨트롤 생성
			_btnOk		= new Button();
			_txtInput	= new TextBox();
			_lblLabel	= new Label();

			// 자식 컨트롤 속성 설정
			_lblLabel.ForeColor	= Color.DeepPink;
			_lblLabel.Text		= "레이블";
			_btnOk.Text			= "텍스트박스 내용을 Label로 옮김";

			// 자식 컨트롤 이벤트 핸들러 설정
			_btnOk.Click += new EventHandler(btnOk_Click);
			
			// 스킨 파일 설정
			string url		= "Skin.skn";
			// MapPath resolves the file name relative to the page, and File.OpenRead throws if the
			// file is missing. Closing the reader also closes fs.
			FileStream fs	= File.OpenRead(Page.MapPath(url));
			StreamReader sr = new StreamReader(fs, System.Text.Encoding.Default);
			string text		= sr.ReadToEnd();
			sr.Close();

			// 정규식 패턴 설정
			Regex reg		= new Regex(@"{{[^{}]+}}");

			// 정규식을 이용한 스킨 파일 검색
			MatchCollection matchCollection = reg.Matches(text);

			// 스킨 파일에서 발견된 레이아웃에 따라 자식 컨트롤들을 PlaceHolder에 추가
			if(matchCollection.Count > 0)
			{
				// Match 0 also emits the text before it. Each match then emits the text up to the
				// next match, or to the end for the last one, so every character outside tokens is
				// written exactly once. For example, ab{{k1}}cd{{k2}}e yields ab, a control, cd, a
				// control, e. If the file has no tokens, nothing is added at all.
				for(int i=0; i<matchCollection.Count; i++)
				{
					if(i == 0)
					{
						// 첫 레이아웃이 발견된 위치
						string frontPortion = GetFrontPortion(text, matchCollection, i);
						// Empty gaps, such as two adjacent tokens, add no literal control.
						if(frontPortion != string.Empty)
							AddLiteralControl(frontPortion);
						
						SetupEachControl(matchCollection[i])	;

						string backPortion = GetBackPortion(text, matchCollection, i);
						if(backPortion != string.Empty)
							AddLiteralControl(backPortion);
					}
					else
					{
						SetupEachControl(matchCollection[i])	;
						
						string backPortion = GetBackPortion(text, matchCollection, i);
						if(backPortion != string.Empty)
							AddLiteralControl(backPortion);
					}
				}
			}
		}

		private void btnOk_Click(object sender, EventArgs e)
		{
			// Encoded because the label renders its Text as HTML.
			_lblLabel.Text = HttpUtility.HtmlEncode(_txtInput.Text);
		}

		private void SetupEachControl(Match m)
		{
			string keyWord = m.Value;

			// A token that equals none of the four constants is dropped and produces no output.
			switch(keyWord)
			{
				case BUTTON:
					PlaceHolder1.Controls.Add(_btnOk);
					break;

				case TEXTBOX:
					PlaceHolder1.Controls.Add(_txtInput);
					break;

				case LABEL:
					PlaceHolder1.Controls.Add(_lblLabel);
					break;

				case DATE:
					// The date token becomes literal text holding the server's current date rather
					// than a control.
					AddLiteralControl(DateTime.Now.ToString("yyyy년 MM월 dd일"));
					break;
			}
		}

		private void AddLiteralControl(string text)
		{
			PlaceHolder1.Controls.Add(new LiteralControl(text));
		}

		/// <summary>
		/// For index 0, returns the text from the start of the file to the first match; otherwise
		/// returns the gap between the end of the previous match and the start of this one.
		/// </summary>
		private string GetFrontPortion(string origin, MatchCollection mc, int index)
		{
			if(index == 0)
				return origin.Substring(0, mc[index].Index);
			else
				return origin.Substring(mc[index-1].Index + mc[index-1].Length, mc[index].Index - (mc[index-1].Index + mc[index-1].Length));
		}

		private string GetBackPortion(string origin, MatchCollection mc, int index)
		{
			// For the last match, returns everything after it; otherwise returns the gap up to the
			// next match. For example, a match at 2 of length 6 followed by one at 10 gives
			// Substring(8, 2).
			if(index == mc.Count - 1)
				return origin.Substring(mc[index].Index + mc[index].Length);
			else
				return origin.Substring(mc[index].Index + mc[index].Length, mc[index+1].Index - (mc[index].Index + mc[index].Length));
		}
	}
}
