/*
 * Builds product image file names that carry a sale, best or recommendation badge, and creates the
 * badged GIF on first use; it also renders a block-style page navigator. The four public builders
 * pad the product ID to five digits and ask a private selector for a badge suffix. The selector
 * picks the first configured badge the product qualifies for. It reuses the tail stored on the
 * row, or calls a generator and records the new tail through ShopDB. Each generator draws a
 * DB-configured overlay onto both the M_ and S_ JPEG of the product and saves the results as GIFs.
 * CreatePager stands apart and only adds Literal and HyperLink controls to a container.
 */
using System;
using System.Web;
using System.Data;
using System.IO;
using System.Data.SqlClient;
using System.Collections;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Configuration;

using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Shop
{
	/// <summary>
	/// ShopMethods에 대한 요약 설명입니다.
	/// </summary>
	public class ShopMethods
	{
		#region 해당 이미지의 경로를지정
		/// <summary>
		/// 목록의 상품 이미지가 저장된 경로를 리턴
		/// </summary>
		/// <param name="drv">DataRecord 구조</param>
		/// <returns></returns>
		public static string GetImageSNameByIDataRecord(IDataRecord drv)
		{
			// Pads with zeros and keeps the last five characters, so ID 42 gives 00042. An ID
			// longer than five digits keeps only its last five.
			string strTry = "0000" + drv["ID"].ToString();
			strTry = strTry.Substring(strTry.Length - 5);

			string imageHead = "ProdImg";
			
			string badge = GetImageNameStrByDataRecord(drv, imageHead, strTry, "gif");
			// With no badge this returns the plain name, e.g. ProdImgS_00042.jpg. Otherwise it
			// names the generated GIF: ProdImgS_00042, then the badge letter and stored tail, then
			// .gif, which matches what the generators save.
			return imageHead + "S_" + strTry + badge + (badge == string.Empty ? ".jpg" : ".gif");
		}
		
		/// <summary>
		/// 목록의 상품 이미지가 저장된 경로를 리턴
		/// </summary>
		/// <param name="drv">DataRowView 구조</param>
		/// <returns></returns>
		public static string GetImageSNameByDataRowView(DataRowView drv)
		{
			// Same steps as GetImageSNameByIDataRecord, reading the row through a DataRowView.
			string strTry = "0000" + drv["ID"].ToString();
			strTry = strTry.Substring(strTry.Length - 5);

			string imageHead = "ProdImg";
			
			string badge = GetImageNameStrByDataRowView(drv, imageHead, strTry, "gif");
			return imageHead + "S_" + strTry + badge + (badge == string.Empty ? ".jpg" : ".gif");
		}
		
		/// <summary>
		/// 세부상품의 이미지가 저장된 경로를 리턴
		/// </summary>
		/// <param name="drv">DataRecord 구조</param>
		/// <returns></returns>
		public static string GetImageMNameByIDataRecord(IDataRecord drv)
		{
			string strTry = "0000" + drv["ID"].ToString();
			strTry = strTry.Substring(strTry.Length - 5);

			string imageHead = "ProdImg";
			
			string badge = GetImageNameStrByDataRecord(drv, imageHead, strTry, "gif");
			// Same as the S_ builder but names the M_ image; one generation call writes both
			// sizes.
			return imageHead + "M_" + strTry + badge + (badge == string.Empty ? ".jpg" : ".gif");
		}

		/// <summary>
		/// 세부상품의 이미지가 저장된 경로를 리턴
		/// </summary>
		/// <param name="drv">DataRowView 구조</param>
		/// <returns></returns>
		public static string GetImageMNameByDataRowView(DataRowView drv)
		{
			string strTry = "0000" + drv["ID"].ToString();
			strTry = strTry.Substring(strTry.Length - 5);

			string imageHead = "ProdImg";
			
			// Unlike the other three builders, .gif is appended even when the badge is empty, so
			// an unbadged product yields ProdImgM_00042.gif.
			return imageHead + "M_" + strTry + GetImageNameStrByDataRowView(drv, imageHead, strTry, "gif") + ".gif";
		}
		#endregion
		
		#region 각각의 IDException에 대한 Best/Recom 이미지 출력 경로 생성
		/// <summary>
		/// Returns a badge letter plus a file tail, or empty when the product has no badge or its
		/// image could not be made. The row must hold ID and DiscountPercent as int, Recommendation
		/// as byte and the three Generated flags as bool, or the casts throw.
		/// </summary>
		private static string GetImageNameStrByDataRowView(DataRowView drv, string imgNameHead, string imgNameNum, string imageNameExt)
		{
			ShopDB db = new ShopDB();
			// Best product IDs are shared through the cache under ShopBest. On a miss they are
			// read from ShopDB and cached again, so repeated calls reuse one list.
			ArrayList bestIDs = (ArrayList)CommonMethods.GetObjectFromCache("ShopBest");
			if (bestIDs == null)
			{
				bestIDs = new ArrayList();
				SqlDataReader dr = db.GetBestProdectList();
				while(dr.Read()) bestIDs.Add((int)dr["ID"]);
				dr.Close();
				
				CommonMethods.SetObjectToCache("ShopBest", bestIDs, 10);
			}
			
			string imgPriority = ConfigurationSettings.AppSettings["ShopImageSelectPriority"];
			// The setting must split into exactly three comma-separated letters, e.g. S,B,R. Their
			// order decides which badge wins when a product has several.
			string[] imgPriorities = imgPriority.Split(',');
			if (imgPriorities.Length != 3)
				throw new Exception("Web.Config 파일의 <appSettings> 섹션에 ShopImageSelectPriority에 대한 정의가 올바르지 않습니다.");
			
			ArrayList currentItems = new ArrayList();
			int thisID = (int)drv["ID"]; 
			int percentVeiw = (int)drv["DiscountPercent"];
			// IndexOf compares boxed ints by value, so the ID matches an entry added from the
			// reader.
			if (bestIDs.IndexOf(thisID) > -1) currentItems.Add("B");
			if (percentVeiw > 0) currentItems.Add("S");
			if ((byte)drv["Recommendation"] > 0) currentItems.Add("R");
			
			if (currentItems.Count > 0)
			{
				// The first configured letter the product has wins. With priority B,S,R, a product
				// that is both best and discounted takes B.
				foreach(string s in imgPriorities)
					if (currentItems.IndexOf(s) > -1)
					{
						string strTry = string.Empty;
						switch(s)
						{
							case "S":
								// An earlier image is reused through the tail stored on the row.
								// Otherwise one is generated and its tail written back, so later
								// requests take the stored branch. If generation fails, the
								// product falls back to its plain image.
								if ((bool)drv["SaleImageGenerated"])
									strTry = drv["SaleImageTail"].ToString().TrimEnd();
								else if (GenerateSaleImage(percentVeiw.ToString(), imgNameHead, imgNameNum, imageNameExt, ref strTry))
									db.UpdateDaltavanGenerated(thisID, s, strTry);
								else
									return string.Empty;
								break;
							case "B":
								if ((bool)drv["BestImageGenerated"])
									strTry = drv["BestImageTail"].ToString().TrimEnd();
								else if (GenerateBestOrRecomImage("B", imgNameHead, imgNameNum, imageNameExt, ref strTry))
									db.UpdateDaltavanGenerated(thisID, s, strTry);
								else
									return string.Empty;
								break;
							case "R":
								if ((bool)drv["RecomImageGenerated"])
									strTry = drv["RecomImageTail"].ToString().TrimEnd();
								else if (GenerateBestOrRecomImage("R", imgNameHead, imgNameNum, imageNameExt, ref strTry))
									db.UpdateDaltavanGenerated(thisID, s, strTry);
								else
									return string.Empty;
								break;
						}
						// The letter plus the tail, which the builders insert between the padded
						// number and .gif.
						return s + strTry;
					}
				// Reached when no configured letter matches a badge the product has, e.g. priority
				// S,B,X for a product that is only recommended.
				throw new Exception("Web.Config 파일의 <appSettings> 섹션에 ShopImageSelectPriority에 대한 정의가 올바르지 않습니다.");
			}
			else
				return string.Empty;
		}
		
		/// <summary>
		/// Same logic as the DataRowView version, reading through IDataRecord; a change to one
		/// needs the same change in the other.
		/// </summary>
		private static string GetImageNameStrByDataRecord(IDataRecord drv, string imgNameHead, string imgNameNum, string imageNameExt)
		{
			ShopDB db = new ShopDB();
			ArrayList bestIDs = (ArrayList)CommonMethods.GetObjectFromCache("ShopBest");
			if (bestIDs == null)
			{
				bestIDs = new ArrayList();
				SqlDataReader dr = db.GetBestProdectList();
				while(dr.Read()) bestIDs.Add((int)dr["ID"]);
				dr.Close();
				
				CommonMethods.SetObjectToCache("ShopBest", bestIDs, 10);
			}
			
			string imgPriority = ConfigurationSettings.AppSettings["ShopImageSelectPriority"];
			string[] imgPriorities = imgPriority.Split(',');
			if (imgPriorities.Length != 3)
				throw new Exception("Web.Config 파일의 <appSettings> 섹션에 ShopImageSelectPriority에 대한 정의가 올바르지 않습니다.");
			
			ArrayList currentItems = new ArrayList();
			int thisID = (int)drv["ID"]; 
			int percentVeiw = (int)drv["DiscountPercent"];
			if (bestIDs.IndexOf(thisID) > -1) currentItems.Add("B");
			if (percentVeiw > 0) currentItems.Add("S");
			if ((byte)drv["Recommendation"] > 0) currentItems.Add("R");
			
			if (currentItems.Count > 0)
			{
				foreach(string s in imgPriorities)
					if (currentItems.IndexOf(s) > -1)
					{
						string strTry = string.Empty;
						switch(s)
						{
							case "S":
								if ((bool)drv["SaleImageGenerated"])
									strTry = drv["SaleImageTail"].ToString().TrimEnd();
								else if (GenerateSaleImage(percentVeiw.ToString(), imgNameHead, imgNameNum, imageNameExt, ref strTry))
									db.UpdateDaltavanGenerated(thisID, s, strTry);
								else
									return string.Empty;
								break;
							case "B":
								if ((bool)drv["BestImageGenerated"])
									strTry = drv["BestImageTail"].ToString().TrimEnd();
								else if (GenerateBestOrRecomImage("B", imgNameHead, imgNameNum, imageNameExt, ref strTry))
									db.UpdateDaltavanGenerated(thisID, s, strTry);
								else
									return string.Empty;
								break;
							case "R":
								if ((bool)drv["RecomImageGenerated"])
									strTry = drv["RecomImageTail"].ToString().TrimEnd();
								else if (GenerateBestOrRecomImage("R", imgNameHead, imgNameNum, imageNameExt, ref strTry))
									db.UpdateDaltavanGenerated(thisID, s, strTry);
								else
									return string.Empty;
								break;
						}
						return s + strTry;
					}
				throw new Exception("Web.Config 파일의 <appSettings> 섹션에 ShopImageSelectPriority에 대한 정의가 올바르지 않습니다.");
			}
			else
				return string.Empty;
		}
		#endregion

		#region 각각의 이미지에 대한 이미지 처리
		/// <summary>
		/// 알류에 따라 할인중인 상품이라고 표시하기 위해서 우하단에 할인율이 명기된 Sale 이미지를 덮어서 만들어진 파일이 생성됨
		/// </summary>
		/// <param name="percentStr">할인율을 명기한 Display용 문자열</param>
		/// <param name="imgNameHead">이미지가 접두로 사용할 문자열</param>
		/// <param name="imgNameNum">이미지가 사용할 숫자열</param>
		/// <param name="imageTail">DB에서 결정된 이미지 파일이름의 경우 꼬리문자 문자열</param>
		private static bool GenerateSaleImage(string percentStr, string imgNameHead, string imgNameNum, string imageNameExt, ref string imageTail)
		{
			// 알류로 사용될 이미지를 위한 변수들
			string strOverBeforeOrAfterString;
			int iOverStringPlace;
			string strOverStringColor;
			string strOverStringFont;
			int iOverStringSize;
			string strOverImage;
			int[] iOverCoord = new int[2];
			int iOverRotate;
			int iOverAlpha;
			int iOverPercent;
			int[] iOverStringPos = new int[2];
			bool bOverHAuto;
			bool bOverVAuto;
			int iOriginalSize;
			
			// Overlay settings come from the first row ShopDB returns for kind S. With no row
			// nothing is drawn and false is returned.
			ShopDB db = new ShopDB();
			// 그림 정보를 DB에서 읽어옴
			SqlDataReader dr = db.GetDaltavanImageInfo("S");
			if (dr.Read())
			{
				strOverBeforeOrAfterString = dr["appendString"].ToString();
				// A value of 1 puts appendString before the percent; any other value puts it
				// after.
				iOverStringPlace = (int)dr["stringPlace"];
				strOverStringColor = dr["stringColor"].ToString();
				strOverStringFont = dr["stringFont"].ToString();
				iOverStringSize = (int)dr["stringSize"];
				
				strOverImage = dr["overImage"].ToString();
				iOverCoord[0] = (int)dr["overCoordX"];
				iOverCoord[1] = (int)dr["overCoordY"];
				iOverRotate = (int)dr["overRotate"];
				iOverAlpha = (int)dr["overAlpha"];
				iOverPercent = (int)dr["overPercent"];
				iOverStringPos[0] = (int)dr["overStringPosX"];
				iOverStringPos[1] = (int)dr["overStringPosY"];
				bOverHAuto = (bool)dr["overStringHAuto"];
				bOverVAuto = (bool)dr["overStringVAuto"];
				
				// The image width the overlay coordinates were designed for; each product image is
				// scaled against it.
				iOriginalSize = (int)dr["originalSize"];
				dr.Close();
			}
			else
			{
				dr.Close();
				return false;
			}
			
			HttpContext ctx = HttpContext.Current;
			string[] fileNames = new string[2];
			fileNames[0] = imgNameHead + "M_" + imgNameNum;
			fileNames[1] = imgNameHead + "S_" + imgNameNum;
			
			//에러 대처를 위한 try문
			try
			{
				// The current tick count makes the tail unique per generation. Because it is set
				// before the loop, both sizes share one tail, and it is assigned even if a later
				// step fails.
				imageTail = DateTime.Now.Ticks.ToString();

				foreach(string s in fileNames)
				{
					//아이템 이미지의 로딩
					Bitmap objB1 = new Bitmap(ctx.Request.MapPath("/Shop/Images/Products/" + s + ".jpg"));
					Graphics objG1 = Graphics.FromImage(objB1);
					
					// 이미지의 크기가 변화되었을 경우
					float transPercent = (float)objB1.Width/(float)iOriginalSize;
					objG1.ScaleTransform(transPercent,  transPercent);
						
					// 퍼센트 비교중의 퍼센트 출력
					float targetPercent = iOverPercent/100.0f;
					// Appended after the size ratio: overPercent 80 with ratio 0.5 draws the
					// overlay at 0.4 of its own size.
					objG1.ScaleTransform(targetPercent,  targetPercent, MatrixOrder.Append);
						
					// 원하는 좌표로 이동
					int imageStartX = (int)(iOverCoord[0]*transPercent);
					int imageStartY = (int)(iOverCoord[1]*transPercent);
					objG1.TranslateTransform(imageStartX, imageStartY, MatrixOrder.Append);
						
					// 투명도를 설정하기 위함
					ColorMatrix objCM1 = new ColorMatrix();
					objCM1.Matrix00 = 1.0F;
					objCM1.Matrix11 = 1.0F;
					objCM1.Matrix22 = 1.0F;
					// Scales alpha only: overAlpha 70 draws the overlay at 70 percent opacity.
					objCM1.Matrix33 = iOverAlpha/100.0f;
					objCM1.Matrix44 = 1.0F;

					ImageAttributes objIA1 = new ImageAttributes();
					objIA1.SetColorMatrix(objCM1);

					// 투명도 기준 색상을 지정
					Color pixTrans1 = Color.FromArgb(255, 255, 255);
					Color pixTrans2 = Color.FromArgb(255, 255, 255);
					// A key range from pure white to pure white makes exactly the white overlay
					// pixels transparent.
					objIA1.SetColorKey(pixTrans1, pixTrans2);

					//알류 이미지 로딩
					Bitmap objB2 = new Bitmap(ctx.Request.MapPath("/Shop/Images/Sale/" + strOverImage));

					//알류 이미지 회전 및 삽입
					objG1.RotateTransform(iOverRotate);
					objG1.CompositingMode = CompositingMode.SourceOver;
					// RotateTransform prepends by default, so the overlay turns about its own
					// top-left corner before the scaling and offset apply. It is then drawn at the
					// origin of that transformed space.
					Rectangle dRect = new Rectangle(0, 0, objB2.Width, objB2.Height);
					objG1.DrawImage(objB2, dRect, 0, 0, objB2.Width, objB2.Height, GraphicsUnit.Pixel, objIA1);

					//알류 문자열 삽입
					FontFamily objF1 = new FontFamily(strOverStringFont);
					Font objF2 = new Font(objF1, iOverStringSize, FontStyle.Bold, GraphicsUnit.Pixel);
					StringFormat strF1 = new StringFormat();
						
					int iOverStringPosX = 0;
					int iOverStringPosY = 0;
					// A position of -1, or the auto flag, centers the text on that axis in a box
					// the size of the overlay. Otherwise the value is an offset in overlay space.
					if (iOverStringPos[0] != -1 && !bOverHAuto) 
						iOverStringPosX = iOverStringPos[0];
					else
						strF1.Alignment = StringAlignment.Center;
					if (iOverStringPos[1] != -1 && !bOverVAuto)
						iOverStringPosY = iOverStringPos[1];
					else
						strF1.LineAlignment = StringAlignment.Center;
						
					RectangleF drawRect = new RectangleF(iOverStringPosX, iOverStringPosY, objB2.Width, objB2.Height);
					SolidBrush objSB1 = new SolidBrush(Color.FromName(strOverStringColor));
					// For example, percent 30 with appendString % and stringPlace 2 gives 30%. The
					// text uses the same transform, so it rotates, scales and moves with the
					// overlay.
					string TempStr1 = (iOverStringPlace == 1)?strOverBeforeOrAfterString + percentStr:percentStr + strOverBeforeOrAfterString;
					objG1.DrawString(TempStr1, objF2, objSB1, drawRect, strF1);
						
					// 처리된 이미지 저장
					string filesPath = ctx.Server.MapPath("/Shop/Images/Products/");
					// 자신의 이름을 기준으로 뒤에 S가 붙은 파일들을 모두 지울것
					string[] DeletedFileNames = System.IO.Directory.GetFiles(filesPath, s + "S*.gif");
					// Removes earlier sale GIFs of this image, e.g. ProdImgM_00042S*.gif, so only
					// the file with the new tail remains.
					foreach(string DeletedFileName in DeletedFileNames) System.IO.File.Delete(DeletedFileName);

					// Saved in GIF format whatever imageNameExt holds; the selectors pass gif, so
					// the name and format agree.
					objB1.Save(filesPath + s + "S" + imageTail + "." + imageNameExt, ImageFormat.Gif);

					//모두 Dispose시키기
					objB2.Dispose();
					objG1.Dispose();
					objB1.Dispose();
				}
				// 에러가 발생한 경우
			} catch {
				// Any failure while loading, drawing, deleting or saving returns false. A file for
				// the first size may already be written by then.
				return false;
			}
				
			return true;
		}
		
		/// <summary>
		/// 알류에 따라 베스트 또는 추천 상품이라고 표시하기 위해서 Best나 Recom 이미지를 덮어서 만들어진 파일이 생성됨
		/// </summary>
		/// <param name="kind">종류</param>
		/// <param name="imgNameHead">이미지가 접두로 사용할 문자열</param>
		/// <param name="imgNameNum">이미지가 사용할 숫자열</param>
		/// <param name="imageTail">DB에서 결정된 이미지 파일이름의 경우 꼬리문자 문자열</param>
		private static bool GenerateBestOrRecomImage(string kind, string imgNameHead, string imgNameNum, string imageNameExt, ref string imageTail)
		{
			// 알류로 사용될 이미지를 위한 변수들
			string strOverImage;
			int[] iOverCoord = new int[2];
			int iOverRotate;
			int iOverAlpha;
			int iOverPercent;
			int[] iOverStringPos = new int[2];
			int iOriginalSize;
			
			// Same overlay steps as GenerateSaleImage but without text. Kind B takes the overlay
			// from Best and any other kind from Recom; the letter also goes into the saved name.
			ShopDB db = new ShopDB();
			// 그림 정보를 DB에서 읽어옴
			SqlDataReader dr = db.GetDaltavanImageInfo(kind);
			if (dr.Read())
			{
				strOverImage = dr["overImage"].ToString();
				iOverCoord[0] = (int)dr["overCoordX"];
				iOverCoord[1] = (int)dr["overCoordY"];
				iOverRotate = (int)dr["overRotate"];
				iOverAlpha = (int)dr["overAlpha"];
				iOverPercent = (int)dr["overPercent"];
				iOverStringPos[0] = (int)dr["overStringPosX"];
				iOverStringPos[1] = (int)dr["overStringPosY"];
				
				iOriginalSize = (int)dr["originalSize"];
				dr.Close();
			}
			else
			{
				dr.Close();
				return false;
			}
			
			HttpContext ctx = HttpContext.Current;
			string[] fileNames = new string[2];
			fileNames[0] = imgNameHead + "M_" + imgNameNum;
			fileNames[1] = imgNameHead + "S_" + imgNameNum;
			
			//에러 대처를 위한 try문
			try
			{
				imageTail = DateTime.Now.Ticks.ToString();

				foreach(string s in fileNames)
				{
					//아이템 이미지의 로딩
					Bitmap objB1 = new Bitmap(ctx.Request.MapPath("/Shop/Images/Products/" + s + ".jpg"));
					Graphics objG1 = Graphics.FromImage(objB1);
					
					// 이미지의 크기가 변화되었을 경우
					float transPercent = (float)objB1.Width/(float)iOriginalSize;
					objG1.ScaleTransform(transPercent,  transPercent);
						
					// 퍼센트 비교중의 퍼센트 출력
					float targetPercent = iOverPercent/100.0f;
					objG1.ScaleTransform(targetPercent,  targetPercent, MatrixOrder.Append);
						
					// 원하는 좌표로 이동
					int imageStartX = (int)(iOverCoord[0]*transPercent);
					int imageStartY = (int)(iOverCoord[1]*transPercent);
					objG1.TranslateTransform(imageStartX, imageStartY, MatrixOrder.Append);
						
					// 투명도를 설정하기 위함
					ColorMatrix objCM1 = new ColorMatrix();
					objCM1.Matrix00 = 1.0F;
					objCM1.Matrix11 = 1.0F;
					objCM1.Matrix22 = 1.0F;
					objCM1.Matrix33 = iOverAlpha/100.0f;
					objCM1.Matrix44 = 1.0F;

					ImageAttributes objIA1 = new ImageAttributes();
					objIA1.SetColorMatrix(objCM1);

					// 투명도 기준 색상을 지정
					Color pixTrans1 = Color.FromArgb(255, 255, 255);
					Color pixTrans2 = Color.FromArgb(255, 255, 255);
					objIA1.SetColorKey(pixTrans1, pixTrans2);

					//알류 이미지 로딩
					Bitmap objB2;
					if (kind == "B") objB2 = new Bitmap(ctx.Request.MapPath("/Shop/Images/Best/" + strOverImage));
					else objB2 = new Bitmap(ctx.Request.MapPath("/Shop/Images/Recom/" + strOverImage));

					//알류 이미지 회전 및 삽입
					objG1.RotateTransform(iOverRotate);
					objG1.CompositingMode = CompositingMode.SourceOver;
					Rectangle dRect = new Rectangle(0, 0, objB2.Width, objB2.Height);
					objG1.DrawImage(objB2, dRect, 0, 0, objB2.Width, objB2.Height, GraphicsUnit.Pixel, objIA1);
						
					// 처리된 이미지 저장
					string filesPath = ctx.Server.MapPath("/Shop/Images/Products/");
					// 자신의 이름을 기준으로 끝에 B나 R로 끝나는 파일들을 모두 지울것
					string[] DeletedFileNames = System.IO.Directory.GetFiles(filesPath, s + kind + "*.gif");
					// Deletes only earlier GIFs with this letter, so a sale GIF of the same image
					// is kept.
					foreach(string DeletedFileName in DeletedFileNames) System.IO.File.Delete(DeletedFileName);

					objB1.Save(filesPath + s + kind + imageTail + "." + imageNameExt, ImageFormat.Gif);

					//모두 Dispose시키기
					objB2.Dispose();
					objG1.Dispose();
					objB1.Dispose();
				}
				// 에러가 발생한 경우
			} catch {
				return false;
			}
				
			return true;
		}
		#endregion
		
		#region 페이지 작업때 필요한 유틸리티
		/// <summary>
		/// 하단 페이징을 처리하기 위한 함수
		/// </summary>
		/// <param name="ocDest">출력하고자 하는 컨트롤</param>
		/// <param name="CurPage">현재 페이지의 Index(보통 Request로 읽어들임: 0부터 시작)</param>
		/// <param name="RowCount">DB로 부터 가져온 총 게시물의 수</param>
		/// <param name="PageSize">한번에 뿌려주어야 할 게시물의 수</param>
		/// <param name="ListSize">한번에 보일 페이지 리스트의 숫자값</param>
		/// <param name="strUrl">Pager 탐색 리스트에서 숫자이외의 기호를 클릭해서 이동할때 돌아가는 주소</param>
		/// <param name="strPage">Pager 탐색 리스트에서 URL의 GET값으로 넘길 Page변수명</param>
		public static void CreatePager(System.Web.UI.Control ocDest, int CurPage, int RowCount, int PageSize, int ListSize, string strUrl, string strPage)
		{
			// CurPage is zero-based while the shown numbers are one-based. Example: CurPage 12,
			// ListSize 10, PageSize 10 and RowCount 250 give block 2, pages 11 to 20, and
			// MaxPageNo 25.
			int nPageNo = CurPage/ListSize+1;
			int StartPageNo = (nPageNo-1)*ListSize+1;
			int TargetPageNo = nPageNo*ListSize;
			int ValPageNo;
			// This is the ceiling of RowCount/PageSize. RowCount 0 gives (-1)/10 + 1 = 1, because
			// integer division truncates toward zero. A PageSize or ListSize of 0 throws
			// DivideByZeroException.
			int MaxPageNo = (RowCount-1)/PageSize+1;
			
			System.Web.UI.WebControls.Literal ocLit;
			System.Web.UI.WebControls.HyperLink ocHL;

			// URL에서 GET이 사용중인지 아닌지에 따라 구분
			string strGrade;
			// Joins the page variable with ? or &, depending on whether strUrl already has a query
			// string.
			if(strUrl.IndexOf("?")==-1)
				strGrade="?";
			else
				strGrade="&";
			
			// 1 ... 이 나오는 경우
			if(StartPageNo>1)
			{
				// Shown only past the first block: a link to page 1, and a ◁ link to
				// StartPageNo-2. That is the zero-based index of the previous block's last page
				// (9, i.e. page 10, in the example).
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "["; ocDest.Controls.Add(ocLit);
				ocHL = new System.Web.UI.WebControls.HyperLink(); ocHL.Text = "1"; ocHL.NavigateUrl = strUrl + strGrade + strPage + "=0"; ocDest.Controls.Add(ocHL);
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "]"; ocDest.Controls.Add(ocLit);

				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "&nbsp;"; ocDest.Controls.Add(ocLit);
				
				ValPageNo = StartPageNo-2;
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "["; ocDest.Controls.Add(ocLit);
				ocHL = new System.Web.UI.WebControls.HyperLink(); ocHL.Text = "<font color=\"red\">◁</font>"; ocHL.NavigateUrl = strUrl + strGrade + strPage + "=" + ValPageNo; ocDest.Controls.Add(ocHL);
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "]"; ocDest.Controls.Add(ocLit);

				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "&nbsp;&nbsp;"; ocDest.Controls.Add(ocLit);
			}

			// Clamps the last block to the real page count, e.g. pages 21 to 25 when MaxPageNo is
			// 25.
			if (TargetPageNo>MaxPageNo) TargetPageNo = MaxPageNo;
			for(int i=StartPageNo; i<=TargetPageNo; i++)
			{
				// The current page, CurPage+1, is printed bold without a link. The other pages
				// link to i-1 because the variable is zero-based.
				if (i!=CurPage+1)
				{
					ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "["; ocDest.Controls.Add(ocLit);
					ocHL = new System.Web.UI.WebControls.HyperLink(); ocHL.Text = i.ToString(); ocHL.NavigateUrl = strUrl + strGrade + strPage + "=" + (i-1); ocDest.Controls.Add(ocHL);
					ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "]"; ocDest.Controls.Add(ocLit);
				}
				else
				{
					ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "<b>[" + i + "]</b>"; ocDest.Controls.Add(ocLit);
				}
			}

			// ... 10을 출력하는 경우
			if (TargetPageNo<MaxPageNo)
			{
				// When later blocks exist, ▷ links to index TargetPageNo, the first page of the
				// next block (20 → page 21), and a final link goes to index MaxPageNo-1.
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "&nbsp;&nbsp;"; ocDest.Controls.Add(ocLit);

				ValPageNo = TargetPageNo;
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "["; ocDest.Controls.Add(ocLit);
				ocHL = new System.Web.UI.WebControls.HyperLink(); ocHL.Text = "<font color=\"red\">▷</font>"; ocHL.NavigateUrl = strUrl + strGrade + strPage + "=" + ValPageNo; ocDest.Controls.Add(ocHL);
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "]"; ocDest.Controls.Add(ocLit);

				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "&nbsp;"; ocDest.Controls.Add(ocLit);
			
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "["; ocDest.Controls.Add(ocLit);
				ocHL = new System.Web.UI.WebControls.HyperLink(); ocHL.Text = MaxPageNo.ToString(); ocHL.NavigateUrl = strUrl + strGrade + strPage + "=" + (MaxPageNo-1); ocDest.Controls.Add(ocHL);
				ocLit = new System.Web.UI.WebControls.Literal(); ocLit.Text = "]"; ocDest.Controls.Add(ocLit);
			}
		}
		#endregion
	}
}
