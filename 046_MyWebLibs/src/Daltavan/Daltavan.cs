/*
 * Composes an overlay image and optional text onto a numbered base image in an ASP.NET
 * application. The result is written to a file under a derived directory or straight to the HTTP
 * response. An instance is set up either from explicit arguments or from a named definition that
 * the DaltavanConfiguration section handler produces; Init normalizes the base directory, captures
 * HttpContext.Current and creates the output directory. Image names are built from a zero-padded
 * number, a head, the first letter of the size name and a per-size extension. The instance
 * GenerateImage methods resolve the kind folder and hand drawing to the static GenerateImage,
 * which returns the composed Bitmap for them to save and dispose.
 */
using System;
using System.IO;
using System.Web;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections;
using System.Configuration;
using Drawing2D = System.Drawing.Drawing2D;

namespace MyWebLibs.Daltavan
{
	public class Daltavan
	{
		private string _baseDir;
		private string _imgHead;
		private string _daltavanDirName;
		private ImageFormat _imgFormatL;
		private ImageFormat _imgFormatM;
		private ImageFormat _imgFormatS;
		/// <summary>
		/// Reference width, in pixels, against which overlay and text offsets are given. The
		/// default -1 makes the static GenerateImage use the base image's own width, which gives a
		/// scale ratio of 1.
		/// </summary>
		private int _orgWidth = -1;				//pixels
		private ArrayList _kinds;
		/// <summary>
		/// Captured once in Init from HttpContext.Current. Every MapPath call and every response
		/// write uses it, so an instance is tied to the request that created it.
		/// </summary>
		private HttpContext _context;
		private string _uniqueID;

		public string BaseDir
		{	get{return _baseDir;}
			set{_baseDir = value;} }
		public string ImageHead
		{	get{return _imgHead;}
			set{_imgHead = value;} }
		public string DaltavanDirName
		{	get{return _daltavanDirName;}
			set{_daltavanDirName = value;} }
		/// <summary>
		/// _baseDir already ends in '/' after Init, so this only has to add a trailing '/' to the
		/// directory name. For example, "img/" plus "alt" gives "img/alt/".
		/// </summary>
		public string DaltavanDirPath
		{	get{	string imgHeadPath = _baseDir + _daltavanDirName;
					return (imgHeadPath[imgHeadPath.Length - 1] == '/') ? imgHeadPath : imgHeadPath + "/" ;}}
		public ImageFormat ImageFormatL
		{	get{return _imgFormatL;}
			set{_imgFormatL = value;} }
		public ImageFormat ImageFormatM
		{	get{return _imgFormatM;}
			set{_imgFormatM = value;} }
		public ImageFormat ImageFormatS
		{	get{return _imgFormatS;}
			set{_imgFormatS = value;} }
		public int OriginalWidth
		{	get{return _orgWidth;}
			set{_orgWidth = value;} }
		public ArrayList Kinds
		{	get{return _kinds;} }


		public Daltavan(string baseDir, string imgHead, string daltavanDirName, ImageFormat imgFmtL, ImageFormat imgFmtM, ImageFormat imgFmtS, ArrayList kinds)
		{
			Init(baseDir, imgHead, daltavanDirName, imgFmtL, imgFmtM, imgFmtS, kinds);
		}
		/// <summary>
		/// The Hashtable comes from DaltavanConfiguration.Create. An unknown defName yields null,
		/// and the cast to the ConfigInfo struct then throws. Format strings other than exactly
		/// "gif", "jpg" or "png" become a null ImageFormat.
		/// </summary>
		public Daltavan(string defName)
		{
			Hashtable htDefs = (Hashtable)ConfigurationSettings.GetConfig("Daltavan/DaltavanDef");
			DaltavanConfiguration.ConfigInfo defCInfo = (DaltavanConfiguration.ConfigInfo)htDefs[defName];			
			Init(defCInfo.BaseDir, defCInfo.ImageNameHead, defCInfo.DaltavanDirName, GetImageFormat(defCInfo.ImageFormatL), GetImageFormat(defCInfo.ImageFormatM), GetImageFormat(defCInfo.ImageFormatS), defCInfo.Kinds);
		}
		
		public void SetUniqueID()
		{
			// The current tick count, as a long decimal string, makes each generated alternate
			// file name distinct. A null id (never set) adds nothing to names, because string
			// concatenation treats null as empty.
			_uniqueID = DateTime.Now.Ticks.ToString();
		}
		public void SetUniqueID(string uniqueID)
		{
			_uniqueID = uniqueID;
		}
		public string GetUniqueID()
		{
			return _uniqueID;
		}
		/// <summary>
		/// For example, no=42, head "p", Large with a GIF format gives front "p000042_L", ext
		/// ".gif" and the path baseDir + "p000042_L.gif".
		/// </summary>
		public string GetImagePathByNo(int no, ImageSize imgSize, out string front, out string ext)
		{
			front = Daltavan.GetImageNameFront(no, _imgHead, ((Enum)imgSize).ToString()[0] + "");
			ext	= GetImageExtention( GetImageFormatPerSize(imgSize));
			return _baseDir + front + ext;
		}
		/// <summary>
		/// The returned path is DaltavanDirPath + front + uniqueID + kindSimpler + ext, e.g.
		/// "img/alt/p000042_L" + id + "bb.gif". When isNew is true, older variants are deleted and
		/// the image is rendered. If rendering fails, only DaltavanDirPath comes back. When isNew
		/// is false, the name is only computed and the file is not checked.
		/// </summary>
		public string GetAltImagePathByNo(int no, ImageSize imgSize, string kindSimpler, bool isNew, GenerateParams gp)
		{
			string imgPath;
			string front, ext;
			GetImagePathByNo(no, imgSize, out front, out ext);

			string frontImgName		= front;
			string backImgName		= kindSimpler + ext;

			if(isNew == true)
			{
				string orgImgPath		= front + ext;
				imgPath					= frontImgName + GetUniqueID() + backImgName;
				// The wildcard pattern front*kindSimpler+ext matches variants with any earlier
				// unique id. Deleting first leaves only the freshly named file for this number,
				// size and kind.
				ClearPrevAltImages(this.DaltavanDirPath, frontImgName, backImgName);
				if( GenerateImage	(orgImgPath, gp.OverImageName,
									 gp.AppendString, gp.StringDependentOnImage,
									 gp.StringRotate, gp.StringAlpha,
									 gp.StringColor, gp.StringFont, gp.StringSize,
									 gp.OverXY, gp.OverRotate, gp.OverAlpha, gp.OverPercent,
									 gp.OverStringPosXY, gp.OverStringHAuto, gp.OverStringVAuto,
									 imgPath, imgSize, kindSimpler) == false)
					imgPath = string.Empty;
			}
			else
			{
				imgPath		= frontImgName + GetUniqueID() + kindSimpler + ext;
			}
			return DaltavanDirPath + imgPath;
		}
		/// <summary>
		/// Linear scan in which the first matching Simpler wins. Returns null when nothing matches,
		/// and both GenerateImage instance methods turn that null into an exception.
		/// </summary>
		public string GetKindNameByKindSimpler(string kindSimpler)
		{
			foreach(Kind kind in _kinds)
				if(kind.Simpler == kindSimpler)
					return kind.Nmae;
			return null;
		}
		/// <summary>
		/// Any other format, including null, yields an empty extension, so the built file names
		/// then have none.
		/// </summary>
		public string GetImageExtention(ImageFormat imgFmt)
		{
			if(imgFmt == ImageFormat.Gif)
				return ".gif";
			if(imgFmt == ImageFormat.Jpeg)
				return ".jpg";
			if(imgFmt == ImageFormat.Png)
				return ".png";
			return string.Empty;
		}
		/// <summary>
		/// Every size other than Large and Middle, including combined or undefined values, uses the
		/// small format.
		/// </summary>
		public ImageFormat GetImageFormatPerSize(ImageSize imgSize)
		{
			switch(imgSize)
			{
				case ImageSize.Large	: return _imgFormatL;
				case ImageSize.Middle	: return _imgFormatM;
				default					: return _imgFormatS;
			}
		}
		/// <summary>
		/// Maps the virtual directory to a physical one and deletes each file matching
		/// frontName*backendName, e.g. "p000042_L*bb.gif".
		/// </summary>
		public void ClearPrevAltImages(string dir, string frontName, string backendName)
		{
			string mapedPath = _context.Server.MapPath(dir);
			string[] fileNames = Directory.GetFiles(mapedPath, frontName + "*" + backendName);
			foreach(string fileName in fileNames)
				File.Delete(fileName);
		}


		/// <summary>
		/// The overlay is read from baseDir/kindName/overImage, so each kind has its own subfolder.
		/// The bitmap is saved in the format for imgSize and disposed only when drawing succeeded.
		/// </summary>
		public bool GenerateImage(string baseImage, string overImage, string appendString, bool stringDependentOnImage, 
								  int stringRotate, int stringAlpha, string stringColor, string stringFont, int stringSize, 
								  int[] overXY, int overRotate, int overAlpha, int overPercent, int[] overStringPosXY, bool overStringHAuto, bool overStringVAuto,
								  string resultImage, ImageSize imgSize, string kindSimpler)
		{
			string kindName = GetKindNameByKindSimpler(kindSimpler);
			if(kindName == null)
				throw new Exception(kindSimpler + "은 이 클레스에 지정되지않은 종목입니다.");

			ImageFormat imgFmt = GetImageFormatPerSize(imgSize); 
			Bitmap generatedBitmap;
			bool result = GenerateImage(_baseDir + baseImage, _baseDir + kindName + "/" + overImage,
										appendString, stringDependentOnImage, stringRotate, stringAlpha, stringColor, stringFont, stringSize,
										overXY, overRotate, overAlpha, overPercent, overStringPosXY, overStringHAuto, overStringVAuto, _orgWidth, _context, 
										out generatedBitmap);
			if(result)
			{
				generatedBitmap.Save(_context.Server.MapPath(DaltavanDirPath + resultImage), imgFmt);
				generatedBitmap.Dispose();
			}
			return result;
			
		}
		/// <summary>
		/// Same composition as the file-saving overload, but the bitmap is written to the response
		/// stream. On failure nothing is written and false is returned.
		/// </summary>
		public bool GenerateImageAndSendToClient(string baseImage, string overImage, string appendString, bool stringDependentOnImage, 
							  int stringRotate, int stringAlpha, string stringColor, string stringFont, int stringSize, 
							  int[] overXY, int overRotate, int overAlpha, int overPercent, int[] overStringPosXY, bool overStringHAuto, bool overStringVAuto,
							  ImageSize imgSize, string kindSimpler)
		{
			string kindName = GetKindNameByKindSimpler(kindSimpler);
			if(kindName == null)
				throw new Exception(kindSimpler + "은 이 클레스에 지정되지않은 종목입니다.");

			ImageFormat imgFmt = GetImageFormatPerSize(imgSize);
			Bitmap generatedBitmap;
			bool result = GenerateImage(_baseDir + baseImage, _baseDir + kindName + "/" + overImage,
										appendString, stringDependentOnImage, stringRotate, stringAlpha, stringColor, stringFont, stringSize,
										overXY, overRotate, overAlpha, overPercent, overStringPosXY, overStringHAuto, overStringVAuto, _orgWidth, _context, 
										out generatedBitmap);
			if(result)
			{
				generatedBitmap.Save(_context.Response.OutputStream, imgFmt);
				generatedBitmap.Dispose();
			}
			return result;
		}


		/// <summary>
		/// Draws the overlay scaled, offset, rotated and faded onto the base bitmap, then draws
		/// text either in the overlay's space or as a separate strip. Returns true with the
		/// modified base bitmap in oResult, which the caller must dispose.
		/// </summary>
		public static bool GenerateImage(string baseImagePath, string overImagePath,
										 string appendString, bool stringDOI, int stringRotate, int stringAlpha, string stringColor, 
										 string stringFont, int stringSize,
										 int[] overXY, int overRotate, int overAlpha, int overPercent, int[] overStringPosXY, bool overStringHAuto, bool overStringVAuto,
										 int orgWidth, HttpContext context, out Bitmap oResult)
		{
			
			try{
				//Load and Set Objects
				Bitmap baseImage = new Bitmap(context.Server.MapPath(baseImagePath));
				Bitmap overImage = new Bitmap(context.Server.MapPath(overImagePath));
				if(orgWidth == -1)
					orgWidth = baseImage.Width;

				Graphics g = Graphics.FromImage(baseImage);
				// For example, a base 800 px wide with orgWidth 400 gives ratio 2, so all drawing
				// is doubled to match the larger base.
				float imgScaleRatio = (float)baseImage.Width/orgWidth;
				g.ScaleTransform(imgScaleRatio, imgScaleRatio);
				// Saves the state that holds only the base scale, so the strip-text branch can
				// return to it after the overlay transforms.
				Drawing2D.GraphicsState gs = g.Save();

				//Calculate & Transform
				//Graphics는 좌측이 가로축, 상측이 세로축이다 
					/**overImage WorkBegin**/
				Single overScalingRatio = (Single)overPercent/100;
				// overPercent 50 gives 0.5; appended after the base scale, this makes the
				// overlay's net scale 1.0 in the 800/400 example.
				g.ScaleTransform(overScalingRatio, overScalingRatio, Drawing2D.MatrixOrder.Append);
				// The offsets are scaled by hand and appended last, so they act in device pixels.
				// For example, overXY (10,20) at ratio 2 moves the overlay to (20,40).
				int overPosX = (int)(overXY[0] * imgScaleRatio);
				int overPosY = (int)(overXY[1] * imgScaleRatio);
				g.TranslateTransform(overPosX, overPosY, Drawing2D.MatrixOrder.Append);
				// An identity colour matrix except Matrix33, which multiplies alpha. For example,
				// overAlpha 50 draws the overlay at half opacity.
				ColorMatrix cmatrix		= new ColorMatrix();
				cmatrix.Matrix00			= 1.0f; cmatrix.Matrix11			= 1.0f;	cmatrix.Matrix22			= 1.0f;
				cmatrix.Matrix33			= (Single)overAlpha/100;
				cmatrix.Matrix44			= 1.0f;
				ImageAttributes ia	= new ImageAttributes();
				ia.SetColorMatrix(cmatrix);
				// With both key bounds pure white, only exactly white pixels are made transparent.
				Color temporaryColorKey = Color.FromArgb(255, 255, 255);
				Color colorToBeTransparent = Color.FromArgb(255, 255, 255);
				ia.SetColorKey(temporaryColorKey,colorToBeTransparent);
				
				// The rotation is prepended, so the overlay turns about its own top-left corner
				// before scaling and translation apply.
				g.RotateTransform((float)overRotate);
				g.CompositingMode = Drawing2D.CompositingMode.SourceOver;
				Rectangle overRect = new Rectangle(0,0, overImage.Width, overImage.Height);
				
				g.DrawImage(overImage, overRect, 0,0, overImage.Width, overImage.Height, GraphicsUnit.Pixel, ia);
				
					/**overImage WorkEnd**/
					/**append string   WorkBegin**/
				FontFamily fontFam = new FontFamily(stringFont);
				Font stringfont = new Font(fontFam, stringSize, FontStyle.Bold, GraphicsUnit.Pixel);

				int stringPosX = 0, stringPosY = 0;
				// In this branch the text shares the overlay's rotation, scale and offset. Auto
				// positioning places a rectangle twice the overlay's size starting half a size
				// back. For example, a 100 px wide overlay gives a span from -50 to 150 whose
				// centre, 50, is the overlay's centre.
				if(stringDOI)
				{
					StringFormat stringFormat = new StringFormat();
					if(overStringPosXY[0] == -1 || overStringHAuto == true)
					{
						stringPosX = -(overImage.Width/2);
						stringFormat.Alignment = StringAlignment.Center;
					}
					else
						stringPosX = overStringPosXY[0];
					if(overStringPosXY[1] == -1 || overStringVAuto == true)
					{
						stringPosY = -(overImage.Height/2);
						stringFormat.LineAlignment = StringAlignment.Center;
					}
					else
						stringPosY = overStringPosXY[1];
					RectangleF stringRect = new Rectangle(stringPosX, stringPosY, overImage.Width*2, overImage.Height*2);
					Brush stringBrush = new SolidBrush(Color.FromName(stringColor));
					g.DrawString(appendString, stringfont, stringBrush, stringRect, stringFormat);
				}
				else
				{
					// The text is rendered onto a transparent strip as wide as the base and one
					// font height plus one pixel tall. That strip is then drawn like an image, so
					// stringRotate and stringAlpha can apply to it.
					Bitmap stringBitmap = new Bitmap(baseImage.Width, (int)stringfont.GetHeight(g)+1, g);
					Graphics stringGraphics = Graphics.FromImage(stringBitmap);
					PointF stringPnt = new PointF(0,0);
					Brush stringBrush = new SolidBrush(Color.FromName(stringColor));
					stringGraphics.DrawString(appendString, stringfont, stringBrush, stringPnt);
					
					g.ResetTransform();
					// Returning to the state saved after the base scale drops the overlay's scale,
					// offset and rotation before the strip is placed.
					g.Restore(gs);
					// A -1 coordinate leaves that axis at 0. Other values are scaled by the same
					// ratio as the overlay offsets.
					if(overStringPosXY[0] != -1)
						stringPosX = (int)(imgScaleRatio * overStringPosXY[0]);
					if(overStringPosXY[1] != -1)
						stringPosY = (int)(imgScaleRatio * overStringPosXY[1]);
					g.TranslateTransform(stringPosX, stringPosY, Drawing2D.MatrixOrder.Append);
					g.RotateTransform((float)stringRotate);
					// The colour matrix and attributes are reused, so the strip also gets the
					// white colour key, now with stringAlpha as its opacity.
					cmatrix.Matrix33	= (Single)stringAlpha/100;
					ia.SetColorMatrix(cmatrix);
					overRect		= new Rectangle(0,0, stringBitmap.Width, stringBitmap.Height);
					g.DrawImage(stringBitmap, overRect, 0,0, stringBitmap.Width, stringBitmap.Height, GraphicsUnit.Pixel, ia);

					stringGraphics.Dispose();
					stringBitmap.Dispose();
				}
					/**append string   WorkEnd**/
				oResult = baseImage;
				g.Dispose();
				overImage.Dispose();
				return true;
			}
			catch(Exception)
			{
				// Any exception, such as a missing file, an unknown font family or an offset array
				// with fewer than two entries, yields false and a null bitmap.
				oResult = null;
				return false;
			}
		}

		/// <summary>
		/// Widens the canvas by edgeWidth on each side and by edgeHeight above and below. For
		/// example, 100x80 with edges 10 and 5 becomes 120x90, with the image at (10,5) over the
		/// colour of its own pixel (1,1). A one-pixel black rectangle starts one pixel above and to
		/// the left of the image. On any exception, including an image too small for GetPixel(1,1),
		/// it returns false.
		/// </summary>
		public static bool GenerateExtendedEdgeImage(string orgImagePath, string resultImagePath, int edgeWidth, int edgeHeight, HttpContext context, ImageFormat imgFormat)
		{
			try{
				//Load and Set Objects
				Bitmap orgImage		= new Bitmap(context.Server.MapPath(orgImagePath));
				Bitmap resultImage	= new Bitmap(orgImage.Width + edgeWidth*2, orgImage.Height + edgeHeight*2);
				int x = 0, y = 0;

				Graphics g = Graphics.FromImage(resultImage);
				Color bgColor = orgImage.GetPixel(1,1);
				SolidBrush orgBgColor = new SolidBrush(bgColor);
				g.FillRectangle(orgBgColor, x, y, resultImage.Width, resultImage.Height);

				Color borderColor = Color.FromArgb(0,0,0);
				Pen borderPen = new Pen(borderColor);
				g.DrawRectangle(borderPen, edgeWidth-1, edgeHeight-1, orgImage.Width+2, orgImage.Height+2);

				g.DrawImage(orgImage, edgeWidth, edgeHeight);
				resultImage.Save(context.Server.MapPath(resultImagePath), imgFormat);
				g.Dispose();
				orgImage.Dispose();
				resultImage.Dispose();
				return true;
			}
			catch
			{
				return false;
			}			
		}

		/// <summary>
		/// Pads to six digits and keeps the last six. For example, 42 gives "000042" and 1234567
		/// gives "234567"; the result is head + digits + "_" + tail.
		/// </summary>
		public static string GetImageNameFront(int no, string head, string tail)
		{
			string frontNum = no.ToString().PadLeft(6, '0');
			frontNum = frontNum.Substring(frontNum.Length-6, 6);
			string frontPart = head + frontNum + "_" + tail;
			return frontPart;
		}

		/// <summary>
		/// An empty baseDir throws on the index. Construction needs HttpContext.Current, because
		/// the output directory is mapped and created here.
		/// </summary>
		private void Init(string baseDir, string imgHead, string daltavanDirName, ImageFormat imgFmtL, ImageFormat imgFmtM, ImageFormat imgFmtS, ArrayList kinds)
		{
			_baseDir			= (baseDir[baseDir.Length-1] == '/') ? baseDir : baseDir + "/" ;
			_imgHead			= imgHead;
			_daltavanDirName	= daltavanDirName;
			_imgFormatL			= imgFmtL;
			_imgFormatM			= imgFmtM;
			_imgFormatS			= imgFmtS;
			_kinds				= kinds;

			_context			= HttpContext.Current;

			if(Directory.Exists(_context.Request.MapPath(this.DaltavanDirPath)) == false)
				Directory.CreateDirectory(_context.Request.MapPath(this.DaltavanDirPath));
		}

		/// <summary>
		/// Case-sensitive exact match, so values such as "GIF" or "jpeg" yield null.
		/// </summary>
		private ImageFormat GetImageFormat(string ext)
		{
			if(ext == "gif")
				return ImageFormat.Gif;
			if(ext == "jpg")
				return ImageFormat.Jpeg;
			if(ext == "png")
				return ImageFormat.Png;
			return null;
		}
	}
}
