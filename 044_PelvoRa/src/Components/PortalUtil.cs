/*
 * Renders a member's personal welcome picture. It loads the shared template image, draws the
 * member's name on it twice at two angles, and saves the result as a GIF in the member's folder.
 */
namespace PelvoRa.Components
{
	using System;
	using System.Drawing;
	using System.Drawing.Imaging;
	using System.Drawing.Text;
	using System.IO;
	using System.Web;

	/// <summary>
	/// 포탈의 도구 모음.
	/// </summary>
	public class PortalUtil
	{
		/// <summary>
		/// 웰컴보드(/Home/Welcome.gif)에 이름을 그려 회원의 폴더에 Welcome.gif로 저장한다 (GetWelcome.aspx와 같은 그림).
		/// </summary>
		public static void MakeWelcomeImage(string name, string userDirFullPath)
		{
			Bitmap bmp		= new Bitmap(HttpContext.Current.Server.MapPath("/Home/Welcome.gif"));
			// GDI+ cannot create a Graphics from an indexed-color image such as a GIF. So the
			// template is first drawn onto a new full-color bitmap of the same size.
			Bitmap bmpCopy	= new Bitmap(bmp.Size.Width, bmp.Size.Height);
			Graphics graph	= Graphics.FromImage(bmpCopy);
			graph.DrawImageUnscaled(bmp, 0, 0, bmp.Size.Width, bmp.Size.Height);
			graph.TextRenderingHint = TextRenderingHint.AntiAlias;
			graph.RotateTransform(-20);
			graph.DrawString(name, new Font("궁서", 12, FontStyle.Bold), new SolidBrush(Color.FromArgb(214, 209, 154)), 46, 62, new StringFormat());
			// Resetting first makes the second rotation 12 degrees; without it the two rotations
			// would add up to -8.
			graph.ResetTransform();
			graph.RotateTransform(12);
			graph.DrawString(name, new Font("궁서", 12, FontStyle.Bold), new SolidBrush(Color.FromArgb(128, 117, 0)), 68, 8, new StringFormat());

			bmpCopy.Save(Path.Combine(userDirFullPath, "Welcome.gif"), ImageFormat.Gif);
			graph.Dispose();
			bmpCopy.Dispose();
			bmp.Dispose();
		}
	}
}
