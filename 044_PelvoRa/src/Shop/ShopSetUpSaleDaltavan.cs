/*
 * Lets an admin set up a sale badge: an overlay image and a text are drawn onto three sizes of a
 * base image, previewed, and then saved. Page_Load rebuilds a colour palette on every request. On
 * first load it also fills the font, size and alpha lists and calls InitEnv, which loads the
 * stored "S" record from ShopDB or applies defaults. Clicks and buttons route through Confirm,
 * which reads the controls and calls GenerateImage to write three preview GIFs. Overlay and text
 * positions move between requests in ViewState keys that InitEnv seeds, Confirm updates and
 * btnApply reads when it saves.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Reflection;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using MyWebLibs.Utilities;
using PelvoRa.Components;
using Drawing = System.Drawing;
using Drawing2D = System.Drawing.Drawing2D;

namespace PelvoRa.Shop
{
	/// <summary> 
	///		Summary description for ShopSetUpSaleDaltavan.
	/// </summary>
	public abstract class ShopSetUpSaleDaltavan : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.TextBox txtAppendString;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstStringPlace;
		protected System.Web.UI.WebControls.Table tablColors;
		protected System.Web.UI.WebControls.Label lblSelectedColor;
		protected System.Web.UI.WebControls.TextBox txtSelectedColor;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.DropDownList drpdnlstStringFonts;
		protected System.Web.UI.WebControls.DropDownList drpdnlstStringFontSize;
		protected System.Web.UI.WebControls.ImageButton imgbtnOver;
		protected System.Web.UI.WebControls.CheckBox chkboxOverHAuto;
		protected System.Web.UI.WebControls.CheckBox chkboxOverVAuto;
		protected System.Web.UI.WebControls.TextBox txtOverRotate;
		protected System.Web.UI.WebControls.RangeValidator RangeValidator1;
		protected System.Web.UI.WebControls.DropDownList drpdnlstOverAlpha;
		protected System.Web.UI.WebControls.TextBox txtOverPercent;
		protected System.Web.UI.WebControls.RangeValidator RangeValidator2;
		protected System.Web.UI.WebControls.Button btnSubmit;
		protected System.Web.UI.WebControls.ImageButton ImageButton1;
		protected System.Web.UI.WebControls.LinkButton lnkbtnChangeOverImage;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnOpenOverManagerWin;
		protected System.Web.UI.WebControls.Image Image1;
		protected System.Web.UI.WebControls.Image Image2;
		protected System.Web.UI.WebControls.Button btnApply;
		protected System.Web.UI.WebControls.Button btnReset;
		/// <summary>
		/// Holds the overlay file name relative to /Shop/Images/Sale/; Confirm passes it to
		/// GenerateImage, which resolves it through MapSaleImagePath, and btnApply saves it as is.
		/// </summary>
		protected System.Web.UI.HtmlControls.HtmlInputHidden hiddenOverImage;

		#region 웹폼 디자이너에서 생성한 코드
		//웹 폼 디자이너를 지원하는 데 필요합니다.
		//
		// CODEGEN: 이 호출은 웹 폼 디자이너에 의해 필요합니다.
		// 코드 편집기를 사용하여 수정하지마세요.
		//

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 각각의 색상을 세로 15개씩 테이블에 붙인다.
			TableRow row =null;
			// Counts the colour cells added so far; every 15th cell starts a new row, so cells
			// 0–14 fill row one and cell 15 opens row two.
			int num =0;
			Type objColor = typeof(Drawing.Color);
			// Only properties whose type is Color are kept, which are the named colours; their
			// names are later fed back through Color.FromName.
			PropertyInfo[] info = objColor.GetProperties();
			int length = info.Length;
			foreach(PropertyInfo p in info)
			{
				if ( p.PropertyType.Name=="Color" )
				{
					if ( (num %15 )==0 )
					{
						row = new TableRow();
						tablColors.Rows.Add(row);
					}  
					TableCell cell = new TableCell();
					cell.Width = 7;
					cell.Height = 7;
					cell.BackColor = Drawing.Color.FromName(p.Name);
					// Clicking a swatch copies its background to the label and writes the colour
					// name into txtSelectedColor, so the choice reaches the server on the next
					// postback.
					cell.Attributes["onclick"] = "document.all['" + lblSelectedColor.ClientID + "'].style.backgroundColor=this.style.backgroundColor;document.all['" + txtSelectedColor.ClientID + "'].value='" + p.Name + "'";
					if ( num==(length-1) )
						cell.ColumnSpan=num%15;
					row.Cells.Add(cell);
					num ++;
				} 
			}
			// Rebuilds the swatch from the posted name on every request, because client script may
			// have changed the text box.
			lblSelectedColor.BackColor = Drawing.Color.FromName(txtSelectedColor.Text);
			if (!IsPostBack)
			{
				InstalledFontCollection IFC = new InstalledFontCollection();
				FontFamily[] FFs = IFC.Families;	//getting installed fonts
				ArrayList Fonts = new ArrayList();	//array to hold font names
				foreach(FontFamily ff in FFs)
				{
					Fonts.Add(ff.Name);		//putting all installed fonts to arraylist
				}
				// 폰트
				drpdnlstStringFonts.DataSource =Fonts;
				drpdnlstStringFonts.DataBind();
				// 폰트 크기
				for ( int i=5;i<60;i++ )
				{
					drpdnlstStringFontSize.Items.Add(i.ToString());
				}
				// 알파값
				for ( int i=1;i<=100;i++ )
				{
					drpdnlstOverAlpha.Items.Add(i.ToString());
				}
				// Must run after the lists are filled, because InitEnv selects items by value and
				// by index.
				InitEnv();
			}
		}

		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		#endregion

		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.imgbtnOver.Click += new System.Web.UI.ImageClickEventHandler(this.imgbtnOver_Click);
			this.btnSubmit.Click += new System.EventHandler(this.btnSubmit_Click);
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
			this.ImageButton1.Click += new System.Web.UI.ImageClickEventHandler(this.ImageButton1_Click);
			this.lnkbtnChangeOverImage.Click += new System.EventHandler(this.lnkbtnChangeOverImage_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		/// <summary>
		/// Mode 1 takes the overlay position from this click on the base preview, then enables the
		/// controls that InitEnv disables while no position exists.
		/// </summary>
		private void ImageButton1_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			Confirm(1);
			btnSubmit.Enabled=true;
			btnOpenOverManagerWin.Disabled=false;
			btnApply.Enabled=true;
			imgbtnOver.Attributes.Remove("disabled");
		}

		// 합성
		private void btnSubmit_Click(object sender, System.EventArgs e) => Confirm(2);

		// OVER 이미지 합성
		private void imgbtnOver_Click(object sender, System.Web.UI.ImageClickEventArgs e) => Confirm(3);

		// 새로 OVER 이미지를 선택한 후 저장되어있는 나머지 정보를 가지고 정합시킨다
		private void lnkbtnChangeOverImage_Click(object sender, System.EventArgs e)
		{
			// Shows the newly chosen overlay, then re-renders with the positions already kept in
			// ViewState.
			imgbtnOver.ImageUrl = "/Shop/Images/Sale/"+hiddenOverImage.Value;
			Confirm(2);
		}

		// 원상태로
		private void btnReset_Click(object sender, System.EventArgs e) => InitEnv();

		// 저장
		private void btnApply_Click(object sender, System.EventArgs e)
		{
			string appendString		= txtAppendString.Text; 
			int stringPlace			= Int32.Parse(rdobtnlstStringPlace.SelectedItem.Value);
			string stringColor		= txtSelectedColor.Text;
			string stringFont		= drpdnlstStringFonts.SelectedItem.Value;
			int stringSize			= Int32.Parse(drpdnlstStringFontSize.SelectedItem.Value);
			string overImage		= hiddenOverImage.Value;
			// Both arrays hold x at index 0 and y at index 1; -1 marks a position not yet set.
			int[] overXY			= (int[])ViewState["overXY"];
			int[] overStringPosXY	= (int[])ViewState["overStringPosXY"];
			bool overStringHAuto	= chkboxOverHAuto.Checked;
			bool overStringVAuto	= chkboxOverVAuto.Checked;
			// Set by GenerateImage to the width of the large base GIF; it stays -1 under the
			// defaults until an image has been generated.
			int originalSize		= (int)ViewState["originalSize"];
			int overRotate;
			// Blank or non-numeric input falls back to a rotation of 0, an alpha of 100 and a
			// scale percent of 100, the same fallbacks Confirm uses.
			try
			{
				overRotate				= Int32.Parse(txtOverRotate.Text);
			}
			catch
			{
				overRotate = 0;
			}
			int overAlpha;
			try
			{
				overAlpha				= Int32.Parse(drpdnlstOverAlpha.SelectedItem.Value);
			}
			catch
			{
				overAlpha = 100;
			}
			int overPercent;
			try
			{
				overPercent				= Int32.Parse(txtOverPercent.Text);
			}
			catch
			{
				overPercent				= 100;
			}
			ShopDB shop = new ShopDB();
			// The "S" key matches the record that InitEnv reads back.
			shop.SaveDaltavanImageInfo("S",appendString,stringPlace,stringColor,stringFont,stringSize,overImage,
				overXY[0],overXY[1],overRotate,overAlpha,overPercent,overStringPosXY[0],overStringPosXY[1],overStringHAuto,overStringVAuto,originalSize);
			Response.Redirect(GetLink("쇼핑메인"));
		}

		// 초기 관련 정보를 설정한다.
		private void InitEnv()
		{
			int[]  overXY		= new int[2];
			int[]  overStringPosXY	= new int[2];
			ShopDB shop = new ShopDB();
			SqlDataReader dr = shop.GetDaltavanImageInfo("S");
			// 저장된 상태
			if ( dr.Read() ) 
			{
				txtAppendString.Text				= dr["appendString"].ToString();	
				// If the stored value is not in the list, FindByValue yields null, and IndexOf
				// then gives -1, which clears the selection.
				rdobtnlstStringPlace.SelectedIndex	= rdobtnlstStringPlace.Items.IndexOf(rdobtnlstStringPlace.Items.FindByValue(dr["stringPlace"].ToString()));
				string stringColor					= dr["stringColor"].ToString();
				lblSelectedColor.BackColor			= Drawing.Color.FromName(stringColor);
				txtSelectedColor.Text				= stringColor;
				string stringFont					= dr["stringFont"].ToString();
				drpdnlstStringFonts.SelectedIndex	= drpdnlstStringFonts.Items.IndexOf(drpdnlstStringFonts.Items.FindByValue(stringFont));
				string stringSize					= dr["stringSize"].ToString();
				drpdnlstStringFontSize.SelectedIndex = drpdnlstStringFontSize.Items.IndexOf(drpdnlstStringFontSize.Items.FindByValue(stringSize));
				hiddenOverImage.Value				= dr["overImage"].ToString();
				overXY[0]							= (int)dr["overCoordX"];
				overXY[1]							= (int)dr["overCoordY"];
				ViewState["overXY"]					= overXY;
				txtOverRotate.Text					= dr["overRotate"].ToString();
				string overAlpha					= dr["overAlpha"].ToString();
				drpdnlstOverAlpha.SelectedIndex			= drpdnlstOverAlpha.Items.IndexOf(drpdnlstOverAlpha.Items.FindByValue(overAlpha));
				txtOverPercent.Text					= dr["overPercent"].ToString();
				overStringPosXY[0]					= (int)dr["overStringPosX"];
				overStringPosXY[1]					= (int)dr["overStringPosY"];
				ViewState["overStringPosXY"]		= overStringPosXY;
				chkboxOverHAuto.Checked				= (bool)dr["overStringHAuto"];
				chkboxOverVAuto.Checked				= (bool)dr["overStringVAuto"];
				ViewState["originalSize"]			= (int)dr["originalSize"];
			}
			// 저장되지 않은 상태
			else
			{
				// The defaults are the second placement option, DarkRed, size 25, alpha 70 and the
				// overlay image Over1.gif.
				rdobtnlstStringPlace.SelectedIndex		= 1;
				lblSelectedColor.BackColor				= Drawing.Color.DarkRed;
				txtSelectedColor.Text					= "DarkRed";
				drpdnlstStringFonts.SelectedIndex			= 0;
				drpdnlstStringFontSize.SelectedIndex		= 20;
				hiddenOverImage.Value					= "Over1.gif";
				// The -1 sentinel is tested below, and GenerateImage tests it for the text
				// position.
				overXY[0]								= overXY[1]=-1;
				ViewState["overXY"]						= overXY;
				txtOverRotate.Text						= "";
				drpdnlstOverAlpha.SelectedIndex			= 69;
				txtOverPercent.Text						= "";
				overStringPosXY[0]						= overStringPosXY[1]=-1;
				ViewState["overStringPosXY"]			= overStringPosXY;
				chkboxOverVAuto.Checked					= chkboxOverHAuto.Checked=false;
				ViewState["originalSize"]				= -1;
			}
			// The reader is closed before Confirm runs, because Confirm may make further
			// database-free work but must not leave the reader open across the rest of the
			// request.
			dr.Close();
			imgbtnOver.ImageUrl = "/Shop/Images/Sale/"+hiddenOverImage.Value;
			// 베이스 이미지 합성전상태라면...
			if ( overXY[0] == -1 )
			{
				btnSubmit.Enabled	= false;
				imgbtnOver.Attributes["disabled"]="true";
				btnOpenOverManagerWin.Disabled=true;
				btnApply.Enabled = false;
			}
			// 합성후 상태라면...
			else
			{
				// When a position is stored, the preview is regenerated from it right away.
				Confirm(2);
				btnSubmit.Enabled=true;
				btnOpenOverManagerWin.Disabled=false;
				btnApply.Enabled=true;
				imgbtnOver.Attributes.Remove("disabled");
			}
		}

		/// <summary>
		/// buttonNum selects where the positions come from: 1 takes the overlay position from a
		/// click on the base preview and keeps the stored text position; 2 reuses both stored
		/// positions; any other value keeps the stored overlay position and takes the text position
		/// from a click on the overlay image.
		/// </summary>
		private void Confirm(int buttonNum)
		{
			// Fixed number that is drawn next to appendString on every generated image.
			string percentStr		= "25";
			string appendString		= txtAppendString.Text; 
			int stringPlace			= Int32.Parse(rdobtnlstStringPlace.SelectedItem.Value);
			string stringColor		= txtSelectedColor.Text;
			string stringFont		= drpdnlstStringFonts.SelectedItem.Value;
			string stringSize		= drpdnlstStringFontSize.SelectedItem.Value;
			string overImage		= hiddenOverImage.Value;
			int[] overPos1			= null;	// OVER 이미지를 놓을위치
			int[] overStringPosXY;			// 삽입문자열의 좌표
			bool overStringHAuto	= chkboxOverHAuto.Checked;
			bool overStringVAuto	= chkboxOverVAuto.Checked;

			// Base 이미지 합성시 새로 좌표를 읽는다.
			if ( buttonNum == 1 )
			{
				// Gives the x and y of the click on the image button in this postback, in the
				// displayed image's own pixels.
				overPos1			= Request.MapImageCoordinates(ImageButton1.UniqueID);
				overStringPosXY		= (int[])ViewState["overStringPosXY"];
			}
			// '합성'클릭시
			else if ( buttonNum == 2 )
			{
				overPos1			= (int[])ViewState["overXY"];
				overStringPosXY		= (int[])ViewState["overStringPosXY"];
			}
			// OVER 이미지 합성시 새로 좌표를 읽는다.
			else
			{
				overPos1			= (int[])ViewState["overXY"];
				// This position is relative to the overlay image's own pixels, which is the space
				// in which GenerateImage draws the text.
				overStringPosXY		= Request.MapImageCoordinates(imgbtnOver.UniqueID);
			}
			// overRotate
			int overRotate;
			try
			{
				overRotate = Int32.Parse(txtOverRotate.Text);
			}
			catch
			{
				overRotate = 0;
			}
			// overAlpha
			int overAlpha;
			try
			{
				overAlpha = Int32.Parse(drpdnlstOverAlpha.SelectedItem.Value);
			}
			catch
			{
				overAlpha = 100;
			}
			// overPercent
			int overPercent;
			try
			{
				overPercent				= Int32.Parse(txtOverPercent.Text);
			}
			catch
			{
				overPercent				= 100;
			}
			
			// 새로운 이름의 결과이미지를 생선되게 한다.
			string resultImageName = DateTime.Now.Ticks.ToString();

			GenerateImage(percentStr,appendString,stringPlace,stringColor,stringFont,stringSize,overImage,overPos1,overRotate,overAlpha,overPercent,overStringPosXY,overStringHAuto,overStringVAuto,resultImageName);
			// The suffixes _0, _1 and _2 match the loop index in GenerateImage, which stands for
			// the L, M and S bases.
			ImageButton1.ImageUrl = "/Shop/Images/CompositionImage"+resultImageName+"_0.gif";
			Image1.ImageUrl = "/Shop/Images/CompositionImage"+resultImageName+"_1.gif";
			Image2.ImageUrl = "/Shop/Images/CompositionImage"+resultImageName+"_2.gif";
			ViewState["overStringHAuto"]= overStringHAuto;
			ViewState["overStringVAuto"]= overStringVAuto;
			ViewState["overStringPosXY"]= overStringPosXY;
			ViewState["overXY"]= overPos1;
		}

		// 삽입문자열을 string 을주어 문자열을 주어 기본이미지에 삽입한다.
		// percentStr==>임시
		private void GenerateImage(string percentStr, string appendString, int stringPlace, string stringColor, string stringFont,string stringSize, string overImage, 
			int[] overXY,int overRotate,int overAlpha, int overPercent,int[] overStringPosXY, bool overStringHAuto, bool overStringVAuto,string resultImageName)
		{
			// The large GIF is opened only to read its width as the reference size; for example,
			// with originalSize 400 and an M base 200 pixels wide, fBasePercent becomes 0.5.
			Bitmap BaseImage		= new Bitmap(this.Page.MapPath("/Shop/Images/SampleBaseL.gif"));
			Bitmap OverImage		= new Bitmap(MapSaleImagePath(overImage));
			int originalSize		= BaseImage.Width;
			ViewState["originalSize"]=originalSize;
			string[] ImageFileName = new string[]{"SampleBaseL.jpg","SampleBaseM.jpg","SampleBaseS.jpg"};	// 기본이미지
			for(int i=0;i<ImageFileName.Length;i++)
			{
				BaseImage					= new Bitmap(this.Page.MapPath("/Shop/Images/"+ImageFileName[i]));
				Drawing.Graphics graphic	= Drawing.Graphics.FromImage(BaseImage);
				float fBasePercent = ((float)BaseImage.Width/(float)originalSize);

				// The transforms apply the base scale, then the overlay percent, then the
				// translation. With overXY (100,40), a base factor of 0.5 and overPercent 50, the
				// overlay is drawn at 0.25 scale with its top-left at (50,20).
				graphic.ScaleTransform(fBasePercent,fBasePercent);
				float fRealPercent = (float)overPercent	/100;
				graphic.ScaleTransform(fRealPercent,fRealPercent,Drawing2D.MatrixOrder.Append);

				// The position is scaled only by the base factor, because it was clicked on the
				// large preview; the int cast truncates.
				int ix = (int)(overXY[0]*fBasePercent);
				int iy = (int)(overXY[1]*fBasePercent);
				graphic.TranslateTransform(ix,iy,Drawing2D.MatrixOrder.Append);

				//Create a ColorMatrix that will make the image transparent.
				ColorMatrix cmatrix		= new ColorMatrix();
				cmatrix.Matrix00		= 1.0f;
				cmatrix.Matrix11		= 1.0f;
				cmatrix.Matrix22		= 1.0f;
				// The alpha row scales opacity, so an alpha of 70 draws the overlay at 0.7
				// opacity.
				cmatrix.Matrix33		= (float)overAlpha/100;
				cmatrix.Matrix44		= 1.0f;
				ImageAttributes ia		= new ImageAttributes();
				ia.SetColorMatrix(cmatrix);

				// A colour key from white to white makes pure white overlay pixels fully
				// transparent.
				Drawing.Color c			= Drawing.Color.FromArgb(255,255,255);
				Drawing.Color c2		= Drawing.Color.FromArgb(255,255,255);
				ia.SetColorKey(c, c2);

				// RotateTransform prepends by default, so the rotation, in degrees, turns the
				// overlay about its own top-left corner before scaling and translation.
				graphic.RotateTransform(overRotate);

				graphic.CompositingMode = Drawing2D.CompositingMode.SourceOver; 

				// The rectangle sits at the origin because the transforms above place it.
				Drawing.Rectangle destRect = new Drawing.Rectangle(0, 0, OverImage.Width ,OverImage.Height);
				graphic.DrawImage(OverImage, destRect, 0, 0, OverImage.Width, OverImage.Height, GraphicsUnit.Pixel, ia);
				// 텍스트를 입력 
				FontFamily ff = new FontFamily(stringFont);
				Drawing.Font fnt = new Drawing.Font(ff,Int32.Parse(stringSize),FontStyle.Bold,GraphicsUnit.Pixel);
				StringFormat strformat = new StringFormat();
				int nPosX = 0;
				int nPosY = 0;
				// A -1 coordinate or a checked auto box centres the text on that axis inside the
				// overlay-sized rectangle. For example, (-1, 12) with VAuto off centres the text
				// horizontally and puts its top at y=12.
				if ( overStringPosXY[0] == -1 || overStringHAuto )
					strformat.Alignment =StringAlignment.Center; 
				else
					nPosX = overStringPosXY[0];
				if ( overStringPosXY[1] == -1 || overStringVAuto	)
					strformat.LineAlignment=StringAlignment.Center;
				else
					nPosY = overStringPosXY[1];
				Drawing.Rectangle rectangle = new Drawing.Rectangle(nPosX, nPosY, OverImage.Width, OverImage.Height);
				Drawing.SolidBrush brush = new Drawing.SolidBrush(Drawing.Color.FromName(stringColor));
				string insertString = "";
				// With option 1 the text comes first, so "SALE" gives "SALE25"; any other value
				// gives "25SALE".
				if ( stringPlace == 1 )
					insertString = appendString+percentStr;
				else
					insertString = percentStr+appendString;
				graphic.DrawString(insertString,fnt,brush,rectangle,strformat);

				// 현재의 이미지 파일중 같은 번호를 갖고있는 이미지는 지워라 
				string[] imageList = Directory.GetFiles(MapPath("/Shop/Images/"),"CompositionImage*_"+i+".gif");
				foreach ( string image in imageList)
					File.Delete(image);
				// The JPEG base is written out as a GIF under the tick-based name.
				BaseImage.Save(this.Page.MapPath("/Shop/Images/CompositionImage"+resultImageName+"_"+i+".gif"),ImageFormat.Gif);
				graphic.Dispose();
			}
			OverImage.Dispose();
			BaseImage.Dispose();
		}

		// OVER 이미지 파일의 실제 경로를 구한다. (Sale 폴더 안의 파일만 허용)
		private string MapSaleImagePath(string fileName)
		{
			// The trailing separator makes the prefix test match the whole folder name. A name
			// such as "../x.gif" resolves outside the folder, and an empty or null name resolves
			// to the folder itself; both throw.
			string baseDir = Path.GetFullPath(this.Page.MapPath("/Shop/Images/Sale/"));
			if ( !baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) )
				baseDir += Path.DirectorySeparatorChar;
			string fullPath = Path.GetFullPath(Path.Combine(baseDir, fileName ?? ""));
			if ( !fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) || fullPath.Length == baseDir.Length )
				throw new ArgumentException("Invalid image file name.", "fileName");
			return fullPath;
		}
	}
}
