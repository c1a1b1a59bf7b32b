/*
 * Serves a personalized welcome image: it reads the userName request value, copies Welcome.gif
 * into a same-sized bitmap, draws the name twice at different angles and colors, and streams the
 * result as a GIF; any exception ends the request without further output.
 */
using System;
using System.Web.UI;
using MyWebLibs.Utilities;
using System.Drawing;

namespace PelvoRa
{
	public class GetWelcome : System.Web.UI.Page
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			string userName = CommonMethods.RequestStr(Request.Params["userName"],"");	
			try
			{
				using (Bitmap originalImg = new Bitmap(Page.MapPath("/Home/Welcome.gif")))
				using (Bitmap printImg = new Bitmap(originalImg.Size.Width,originalImg.Size.Height))
				using (Graphics gr = Graphics.FromImage(printImg))
				using (Font font = new Font("궁서", 12, FontStyle.Bold))
				using (SolidBrush brush1 = new SolidBrush(Color.FromArgb(214, 209, 154)))
				using (SolidBrush brush2 = new SolidBrush(Color.FromArgb(128, 117, 0)))
				using (StringFormat format = new StringFormat())
				{
					gr.DrawImageUnscaled(originalImg, 0, 0, originalImg.Size.Width, originalImg.Size.Height);
					gr.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit;
					// Rotation pivots on the image's top-left corner, so the offsets 46,62 are
					// measured along the rotated axes.
					gr.RotateTransform(-20);
					gr.DrawString(userName, font, brush1, 46, 62, format);
					// Without this reset the next rotation would add to the earlier one, giving -8
					// degrees instead of 12.
					gr.ResetTransform();
					gr.RotateTransform(12);
					gr.DrawString(userName, font, brush2, 68, 8, format);
					// Writing straight to the output stream makes the image the response body.
					printImg.Save(this.Response.OutputStream, System.Drawing.Imaging.ImageFormat.Gif);
				}
			}
			catch(Exception)
			{
			}
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			// 
			// CODEGEN: ASP.NET 웹 폼 디자이너에 필요한 호출입니다.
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
