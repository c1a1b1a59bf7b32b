using System;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace Chapter08.Ex06
{
	/// <summary>
	/// Chap08_Ex06에 대한 요약 설명입니다.
	/// </summary>
	public class Chap08_Ex06 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.ImageButton ImageButton1;
		protected System.Web.UI.WebControls.Label Label1;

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
			int[] iCoordinates = Request.MapImageCoordinates(ImageButton1.UniqueID);

			string strResult = string.Empty;

			strResult += "MapImageCoordinates - X : " + iCoordinates[0]
						  + ", Y : " + iCoordinates[1] + "<br>";
						 
			try
			{
				Request.SaveAs(Request.MapPath(Request.ApplicationPath
							  + "/Ex06/HttpRequest"),
							  true);	// includeHeaders 값이 true면 헤더정보도 포함

				strResult += "<br>HTTP 요청을 디스크에 저장하였습니다.<br>";

			}
			catch
			{
				strResult += "<br>HTTP 요청을 디스크에 저장하는데 실패했습니다.<br>";
			}

			// 결과 Response
			Label1.Text = strResult;
		}
	}
}
