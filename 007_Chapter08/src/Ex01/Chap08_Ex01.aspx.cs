using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex01
{
	/// <summary>
	/// Chap08_Ex01에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex01 : System.Web.UI.Page
	{
		/*
		 * 브라우저가 서버에 페이지를 요구할 때 Request에서는 서버 시스템에 대한 정보가
		 * 담겨 있다. 실행되는 파일의 물리적인 경로나 상대 경로, 실행 경로의 절대 URL 등
		 */

		private void Page_Load(object sender, System.EventArgs e)
		{
			string strResult = string.Empty;

			// IIS에서 응용 프로그램에 해당하는 루트 URL Path를 반환한다.
			// 예) /Virtual
			strResult += "ApplicationPath : " + Request.ApplicationPath + "<br>";

			// 실행할 파일의 가성 가상화 디렉터리 경로를 포함한 상대 경로를 반환한다.
			// 예) /Virtual/Ex01/Chap08_Ex01.aspx
			strResult += "CurrentExecutionFilePath : "
						  + Server.HtmlEncode(Request.CurrentExecutionFilePath) + "<br>";

			// 가상 파일을 포함하여 문서의 상대 경로를 반환한다.
			// 예) /Virtual/Ex01/Chap08_Ex01.aspx
			strResult += "FilePath : " + Server.HtmlEncode(Request.FilePath) + "<br>";

			// 가상 파일을 포함하여 요청된 문서의 상대 경로를 반환한다.
			// 예) /Virtual/Ex01/Chap08_Ex01.aspx
			strResult += "Path : " + Server.HtmlEncode(Request.Path) + "<br>";

			// URL의 추가 경로 정보가 제공된 경우 요청에 대한 추가 경로 정보를 반환한다.
			// 예) localhost/Virtual/Ex01/Chap08_Ex01.aspx/TestPath
			strResult += "PathInfo : " + Server.HtmlEncode(Request.PathInfo) + "<br>";

			// IIS에서 응용 프로그램에 해당하는 디렉토리에 대한 실제, 물리적 파일 시스템 경로를 반환한다.
			// 예) d:\inetpub\wwwroot\Virtual\
			strResult += "PhysicalApplicationPath : "
						  + Request.PhysicalApplicationPath + "<br>";

			// 요청된 url의 물리적인 파일 시스템 경로를 반환한다.
			// 예) d:\inetpub\wwwroot\Virtual\Ex01\Chap08_Ex01.aspx
			strResult += "PhysicalPath : " + Server.HtmlEncode(Request.PhysicalPath) + "<br>";

			// RAW URL을 전체 경로로 반환한다. 쿼리스트링을 포함.
			// 예) /Virtual/Ex01/Chap08_Ex01.aspx?TestQueryString=test
			strResult += "RawUrl : " + Server.HtmlEncode(Request.RawUrl) + "<br>";

			// 결과 문자열 Response
			Response.Write( strResult );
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
