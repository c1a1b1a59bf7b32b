using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex07
{
	/// <summary>
	/// Chap08_Ex07에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex07 : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 응답 문서 스트림을 필터링하는 응답 필터 개체를 가져오거나 설정
			// 여기서 필터 객체는 HttpFilter 이다.

			// 문서 본체를 필터링 할 Stream 객체를 생성한다.
			// 처음에는 다른 모든 필터의 기반이 되는 기본 요청이며
			// 여기서는 당연히 Filter 속성의 기본값을 넘겨주면 된다.
			Response.Filter = new HttpFilter(Response.Filter);	// 필터 객체 생성

			Response.Write("이 문자열은 변경됩니다.<br><br>");
			Response.Write("이 문자열은 변경되지 않습니다.<br>");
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
