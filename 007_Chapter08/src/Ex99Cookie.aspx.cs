using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08
{
	/// <summary>
	/// Ex99Cookie에 대한 요약 설명입니다.
	/// </summary>
	public class WebForm3 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button Button1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 콜렉션 입력 방법
			string strResult = string.Empty;
			foreach(string str in Request.Cookies.Keys)
			{
				strResult += str + ",";
			}

			// 새로운 쿠키를 추가한다. Response는 클라이언트의 응답을 의미하므로
			// 기존의 쿠키가 아닌 새로운 쿠키를 추가함을 의미한다.
			HttpCookie cookie = new HttpCookie("cookie_a");	// 쿠키 객체 한개
			cookie.Value = "cookie_a Value";
			cookie.Expires = DateTime.Now.AddMinutes(10);
			Response.AppendCookie(cookie);	// 쿠키 객체를 추가

			Response.Cookies["cookie_b"].Value = "cookie_b Value";
			Response.Cookies["cookie_b"].Expires = DateTime.Now.AddMinutes(10);


			// 멀티 쿠키를 작성하는 방법 : 쿠키 여러 개를 객체에 입력
			HttpCookie multicookie = new HttpCookie("multi_cookie_a");
			multicookie.Values["mc_aa"] = "multi_cookie_a Sub a";
			multicookie.Values["mc_ab"] = "multi_cookie_a Sub b";
			multicookie.Expires = DateTime.Now.AddMinutes(10);
			Response.AppendCookie(multicookie);

			Response.Cookies["multi_cookie_b"]["mc_ba"] = "multi_cookie_b Sub a";
			Response.Cookies["multi_cookie_b"]["mc_bb"] = "multi_cookie_b Sub b";
			Response.Cookies["multi_cookie_b"].Expires = DateTime.Now.AddMinutes(10);

			// 쿠키 접근 방법 : 일반 쿠키 : Response.Cookies["commoncookie"].Value
			// 멀티 쿠키 접근 방법
			HttpCookie cookie_rm = Request.Cookies["multi_cookie_b"];

			// 쿠키에 들은 키 개수 : cookie_rm.Values.Count
			string nValue = cookie_rm == null ? null : cookie_rm["mc_ba"];
		
			// 쿠키 삭제
			Response.Cookies["cookie_a"].Expires = System.DateTime.Now.AddDays(-1);
			Response.Cookies["cookie_a"].Value = null;

			// 세션 객체에 자신 객체 저장하기
			TestClass tc = new TestClass("a", "b");
			Session["tc"] = tc;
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
