using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex03
{
	/// <summary>
	/// Chap08_Ex03에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex03 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button Button1;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.TextBox TextBox1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!IsPostBack)
			{
				Response.Cookies["TestCookie1"].Value = "TestCookie1Value";
				Response.Cookies["TestCookie2"].Value = "TestCookie2Value";
				Response.Cookies["TextBox1"].Value = "Cookie";
			}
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
			this.Button1.Click	+= new System.EventHandler(this.Button1_Click);
			this.Load			+= new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void Button1_Click(object sender, System.EventArgs e)
		{
			string strResult = string.Empty;
			string strIndent = "&nbsp;&nbsp;&nbsp;&nbsp;";

			// GET 메서드의 URL 쿼리스트링, POST 메서드의 폼 변수 정보, HTTP 쿠키 ,
			// HTTP 환경 변수에 대한 정보가 포함된 출력물을 보여준다.

			strResult += "QueryString :<br>";
			foreach (string str in Request.QueryString.Keys)
			{
				// Key와 Value로 보여준다.
				strResult += strIndent + Server.HtmlEncode(str) + " : " + Server.HtmlEncode(Request.QueryString[str]) + "<br>";
			}
			strResult += "<br>";

			strResult += "Form :<br>";
			foreach (string str in Request.Form.Keys)
			{
				strResult += strIndent + Server.HtmlEncode(str) + " : " + Server.HtmlEncode(Request.Form[str]) + "<br>";
			}
			strResult += "<br>";

			strResult += "Cookies :<br>";
			foreach (string str in Request.Cookies.Keys)
			{
				strResult += strIndent + Server.HtmlEncode(str) + " : " +
							  Server.HtmlEncode(Request.Cookies[str].Value) + "<br>";
			}
			strResult += "<br>";

			strResult += "ServerVariables :<br>";
			foreach (string str in Request.ServerVariables.Keys)
			{
				strResult += strIndent + Server.HtmlEncode(str) + " : " +
							  Server.HtmlEncode(Request.ServerVariables[str]) + "<br>";
			}
			strResult += "<br>";

			strResult += "Params :<br>";
			foreach (string str in Request.Params.AllKeys)
			{
				strResult += strIndent + Server.HtmlEncode(str) + " : " +
							  Server.HtmlEncode(Request.Params[str]) + "<br>";
			}

			// 결과 문자열을 Label1 의 Text 속성에 대입
			Label1.Text = strResult;
		}
	}
}
