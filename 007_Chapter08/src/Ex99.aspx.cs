using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08
{
	/// <summary>
	/// Ex99에 대한 요약 설명입니다.
	/// </summary>
	public class WebForm2 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.ImageButton ImageButton1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			string strResult = string.Empty;

			strResult += "ApplicationPath : " + Request.ApplicationPath + "<br>";

			strResult += "CurrentExecutionFilePath : "
						  + Server.HtmlEncode(Request.CurrentExecutionFilePath) + "<br>";

			strResult += "FilePath : " + Server.HtmlEncode(Request.FilePath) + "<br>";

			strResult += "Path : " + Server.HtmlEncode(Request.Path) + "<br>";

			strResult += "PathInfo : " + Server.HtmlEncode(Request.PathInfo) + "<br>";

			strResult += "PhysicalApplicationPath : "
						  + Request.PhysicalApplicationPath + "<br>";

			strResult += "PhysicalPath : "
						  + Server.HtmlEncode(Request.PhysicalPath) + "<br>";

			strResult += "RawUrl : " + Server.HtmlEncode(Request.RawUrl) + "<br>";

			// 밑에는 HttpRequest 만 사용한 2가지 사례 입니다.
			strResult += "<br>";
			strResult += "ContentEncoding.EncodingName : "
						  + Request.ContentEncoding.EncodingName + "<br>";

			Response.Write(strResult);

			// 응답 클라이언트에 의해 응답 서버가 처리할 수 있는 문서 타입을 반환하고.
			int i;
			string []strAcceptType = Request.AcceptTypes;
			for(i = 0; strAcceptType != null && i < strAcceptType.Length; i++)
			{
				Response.Write("Accept Type " + 
					i + ": " + Server.HtmlEncode(strAcceptType[i])	+ "<br>");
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
			this.ImageButton1.Click	+= new
				System.Web.UI.ImageClickEventHandler(this.ImageButton1_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void ImageButton1_Click(object sender,
										System.Web.UI.ImageClickEventArgs e)
		{
			// MapImageCoordinates 메서드는 이미지 단추 컨트롤에서 마우스를 클릭했을
			// 때 클릭한 좌표를 x, y 좌표로 반환한다. 이 메서드는 ClientID 속성값을
			// 인수로 받는데 ClientID는 컨트롤의 실제 클라이언트 ID값이다. UniqueID라고
			// 해도 작동한다. (UniqueID가 좀더 구체적인 수치)
			int[] iCoordinates = Request.MapImageCoordinates(ImageButton1.ClientID);

			Label1.Text = "이미지를 선택한 마우스 좌표 - X : " +
							iCoordinates[0] + ", Y : " + iCoordinates[1];
		}
	}
}
