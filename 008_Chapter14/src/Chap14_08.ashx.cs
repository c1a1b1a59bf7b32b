/*
 * Draws a 100-by-100 GIF from the query string: the background and text colours as HTML colour
 * strings, the text, and a rotation angle in degrees. If a colour string cannot be parsed, the
 * catch block draws a fixed error picture instead, so the client still receives an image.
 */
using System;
using System.Web;
using System.Drawing;
using System.Drawing.Imaging;
using System.Data.SqlClient;
using System.Drawing.Drawing2D;

namespace Chapter14
{
	namespace Ex08
	{
		public class Chap14_08 : IHttpHandler 
		{
			public void ProcessRequest(HttpContext context) 
			{
				string fColor = context.Request.QueryString["fColor"];
				string bColor = context.Request.QueryString["bColor"];
				string strText = context.Request.QueryString["text"];
				// A missing angle parameter converts to 0, which means no rotation.
				int angle = Convert.ToInt32(context.Request.QueryString["angle"]);
				Bitmap bitmap = new Bitmap(100, 100);
				Graphics graphics = Graphics.FromImage(bitmap);
				// The picture goes out alone, without the text the LogEvent module wrote first.
				context.Response.Clear();
				context.Response.ContentType = "image/gif";

				try 
				{
					Color clFColor = ColorTranslator.FromHtml(fColor);
					Color clBColor = ColorTranslator.FromHtml(bColor);

					graphics.FillRectangle(new SolidBrush(clBColor), 0, 0, 100, 100);
					graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
					
					// The rotation turns about the bitmap's top-left corner, so the text drawn at
					// (25, 40) swings around that corner and can leave the 100x100 area at large
					// angles.
					graphics.RotateTransform(angle);

					graphics.DrawString(strText, new Font("바탕", 16f), new SolidBrush(clFColor), 25, 40, new StringFormat());
					bitmap.Save(context.Response.OutputStream, ImageFormat.Gif);
				}
				catch(Exception ex)
				{
					string strMsg = ex.Message;

					graphics.FillRectangle(new SolidBrush(Color.Wheat), 0, 0, 100, 100);
					graphics.DrawString("에러 발생!", new Font("바탕", 14f), new SolidBrush(Color.Black), 20, 40, new StringFormat());
					bitmap.Save(context.Response.OutputStream, ImageFormat.Gif);
				}
				finally 
				{
					// Disposal runs on both paths, after the bitmap has already been written to
					// the response.
					graphics.Dispose();
					bitmap.Dispose();
				}
			}

			public bool IsReusable 
			{
				get { return true; } 
			}
		}
	}
}
