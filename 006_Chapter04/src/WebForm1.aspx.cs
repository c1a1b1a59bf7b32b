using System;
using System.Collections;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter04
{
	public class WebForm1 : System.Web.UI.Page
	{

		private void Page_Load(object sender, System.EventArgs e)
		{
			ArrayList al = new ArrayList();

			al.Add("다3");
			al.Add("5");
			al.Add("가2");
			al.Add("라1");
			al.Add("나6");
			al.Add("바4");
			al.Add("마2");
			al.Add("123");	// 배열의 끝에 "123" 값을 추가한다.
			al.Sort();
			int idx = al.BinarySearch("라1");	// 검색
			idx = al.IndexOf("라1");	// 검색
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion
	}
}
