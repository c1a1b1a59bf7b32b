/*
 * Builds a welcome-board image for the `userName` request value and writes it to the response as a
 * GIF. It loads `/Home/Welcome.gif` and copies it onto a blank bitmap of the same size. It then
 * draws the name twice, each time in a different colour and at a different rotation. Any exception
 * is caught and only its message is kept in a local, so on failure the response carries no image.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Security.Principal;
using System.Web.SessionState;
using System.Web.UI;

namespace PelvoRa
{
	/// <summary>
	/// GetWelcome에 대한 요약 설명입니다.
	/// </summary>
	public class GetWelcome : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 웰컴보드 이미지를 조작하여 HTTP 응답 스트림에 출력
			string strUserName = MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["userName"],"");
			try
			{
				// `Graphics.FromImage` cannot draw on an indexed-pixel bitmap, which a loaded GIF
				// usually is. That is why the text goes onto a new bitmap of the same size, with
				// the original drawn onto it first.
				using (Bitmap bmp		= new Bitmap(Page.MapPath("/Home/Welcome.gif")))
				using (Bitmap bmpCopy	= new Bitmap(bmp.Size.Width,bmp.Size.Height))
				using (Graphics graph	= Graphics.FromImage(bmpCopy))
				using (Font font		= new Font("궁서",12,FontStyle.Bold))
				using (SolidBrush brush1	= new SolidBrush(Color.FromArgb(214, 209, 154)))
				using (SolidBrush brush2	= new SolidBrush(Color.FromArgb(128, 117, 0)))
				using (StringFormat format	= new StringFormat())
				{
					graph.DrawImageUnscaled(bmp, 0, 0, bmp.Size.Width, bmp.Size.Height);
					graph.TextRenderingHint = TextRenderingHint.AntiAlias;
					// Rotation turns about the image origin, so the point 46,62 used below is
					// measured in the rotated space, not in image pixels.
					graph.RotateTransform(-20);
					graph.DrawString(strUserName,font,brush1,46,62,format);
					// Without this reset, the +12 rotation would add to the -20 one and the second
					// name would be drawn at -8 degrees.
					graph.ResetTransform();
					graph.RotateTransform(12);
					graph.DrawString(strUserName,font,brush2,68,8,format);
					bmpCopy.Save(Response.OutputStream,ImageFormat.Gif);
				}
			}
			catch(Exception ex)
			{
				string msg=ex.Message;
			}
		}

		#region 웹 폼 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메소드입니다.
		/// 이 메소드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
