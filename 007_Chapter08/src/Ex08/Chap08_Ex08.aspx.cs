using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex08
{
	/// <summary>
	/// Chap08_Ex08에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex08 : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			// URL 인코드, 디코드

			string strEncode = Request.QueryString["encodeTest"];
			
			// HTML 인코드, 디코드 예 (System.Web.HttpUtility 클래스와 동일)
			string strHtmlEncode = Server.HtmlEncode("<b>HtmlEncode 테스트</b>");
			string strHtmlDecode = Server.HtmlDecode(strHtmlEncode);

			// URL 인코드, 디코드 예 (System.Web.HttpUtility 클래스와 동일)
			string strURLTest = Request.FilePath
								 + "?encodeTest=" + Server.UrlEncode("인코드테스트");

			Response.Write("<A HREF = " + strURLTest + "> URL 인코드 테스트 <br>");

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
