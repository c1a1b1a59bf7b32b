using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex02
{
	/// <summary>
	/// Chap08_Ex02에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex02 : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			string strResult = string.Empty;
			string strIndent = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;";

			// 클라이언트에 의해 응답 서버가 처리할 수 있는 문서 타입을 받아들일 수 있는지를 for 문으로
			// 루프 체크하여 반환한다.
			strResult += "Accept Type : <br>";
			string []strAcceptType = Request.AcceptTypes;
			for (int nCount = 0; strAcceptType != null && nCount < strAcceptType.Length; nCount++)
			{
				strResult += strIndent + nCount + " : " + Server.HtmlEncode(strAcceptType[nCount])	+ "<br>";
			}
			strResult += "<br>";

			// 클라이언트의 브라우저의 여러 가지 정보를 HttpBrowserCapabilities로 반환한다.
			strResult += "Browser Capabilities : <br>";
			HttpBrowserCapabilities browserCapabilities = Request.Browser;
			strResult += strIndent + "Type = " + Server.HtmlEncode(browserCapabilities.Type) + "<br>";
			strResult += strIndent + "Name = " + Server.HtmlEncode(browserCapabilities.Browser) + "<br>";
			strResult += strIndent + "Version = " + Server.HtmlEncode(browserCapabilities.Version) + "<br>";
			strResult += strIndent + "Major Version = "
						  + browserCapabilities.MajorVersion + "<br>";
			strResult += strIndent + "Minor Version = "
						  + browserCapabilities.MinorVersion + "<br>";
			strResult += strIndent + "Platform = "
						  + Server.HtmlEncode(browserCapabilities.Platform) + "<br>";
			strResult += strIndent + "Is Beta = "
						  + browserCapabilities.Beta + "<br>";
			strResult += strIndent + "Is Crawler = "
						  + browserCapabilities.Crawler + "<br>";
			strResult += strIndent + "Is AOL = "
						  + browserCapabilities.AOL + "<br>";
			strResult += strIndent + "Is Win16 = "
						  + browserCapabilities.Win16 + "<br>";
			strResult += strIndent + "Is Win32 = "
						  + browserCapabilities.Win32 + "<br>";
			strResult += strIndent + "Supports Frames = "
						  + browserCapabilities.Frames + "<br>";
			strResult += strIndent + "Supports Tables = "
						  + browserCapabilities.Tables + "<br>";
			strResult += strIndent + "Supports Cookies = "
						  + browserCapabilities.Cookies + "<br>";
			strResult += strIndent + "Supports VB Script = "
						  + browserCapabilities.VBScript + "<br>";
			strResult += strIndent + "Supports JavaScript = "
						  + browserCapabilities.JavaScript + "<br>";
			strResult += strIndent + "Supports Java Applets = "
						  + browserCapabilities.JavaApplets + "<br>";
			strResult += strIndent + "Supports ActiveX Controls = "
						  + browserCapabilities.ActiveXControls + "<br>";
			strResult += strIndent + "CDF = "
						  + browserCapabilities.CDF + "<br>";
			strResult += "<br>";

			// HTTP를 요청한 클라이언트의 정보를 반환하고 사용자 agent 문자열을 반환한다.
			strResult += "UserAgent : " + Server.HtmlEncode(Request.UserAgent) + "<br>";

			// 클라이언트의 >IP 주소를 반환한다.
			strResult += "UserHostAddress : " + Server.HtmlEncode(Request.UserHostAddress) + "<br>";

			// 클라이언트의 DNS 이름을 반환한다.
			strResult += "UserHostName : " + Server.HtmlEncode(Request.UserHostName) + "<br>";
			strResult += "<br>";

			// 응답 클라이언트에 요청된 문서의 이용자 로칼 정보 목록을 반환한다.
			// 문서 언어는 문자열 배열로반환한다.
			strResult += "UserLanguages : <br>";
			if (Request.UserLanguages != null)
			{
				foreach(string str in Request.UserLanguages)
				{
					strResult += strIndent + Server.HtmlEncode(str) + "<br>";
				}
			}

			Response.Write(strResult);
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
