using System;
using System.IO;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex04
{
	/// <summary>
	/// Chap08_Ex04에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex04 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox TextBox1;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Button Button1;

		private void Page_Load(object sender, System.EventArgs e)
		{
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

			// ContentEncoding에 대해 이해하기 쉽게 반환한다.
			strResult += "ContentEncoding : " + Request.ContentEncoding.WebName + "<br>";

			// 콘텐츠의 크기를 바이트로 반환한다.
			strResult += "ContentLength : " + Request.ContentLength + "<br>";

			// 수신투의 MIME 타입을 반환한다.
			strResult += "ContentType : " + Server.HtmlEncode(Request.ContentType) + "<br>";

			// 클라이언트와 서버 간 데이터 전송에 사용되는 http 트랜잭션 방법을 반환한다.
			strResult += "HttpMethod : " + Server.HtmlEncode(Request.HttpMethod) + "<br>";

			// 현재 요청의 바이트까지 수신된 입력 스트림의 바이트 수를 반환한다.
			strResult += "TotalBytes : " + Request.TotalBytes + "<br>";
			strResult += "<br>";			

			// 우선은 Http 헤더를 foreach 문으로 루프하면서 출력해 본다.
			strResult += "Headers :<br>";
			foreach (string str in Request.Headers.Keys)
			{
				// Key와 Value의 형태로 반환한다.
				strResult += strIndent + Server.HtmlEncode(str) + " : " + Server.HtmlEncode(Request.Headers[str]) + "<br>";
			}
			
			// 주의 : 스트림 리더 객체는 반드시 Close 해 준다.
			StreamReader mysr = new StreamReader(Request.InputStream);
			strResult += "<br>";
			strResult += "InputStream : " + Server.HtmlEncode(mysr.ReadToEnd());
			mysr.Close();

			// 결과 Response
			Label1.Text = strResult;
		}
	}
}
