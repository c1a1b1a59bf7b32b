/*
 * Builds a composite preview by drawing an overlay image and a text label onto three product
 * images of different sizes, then saving each result as a GIF. The user places the overlay by
 * clicking the large preview and places the text by clicking the overlay button. Those
 * coordinates, along with the auto-centering flags, are kept in ViewState so later postbacks can
 * redraw with new settings without clicking again. Apply gathers the form values and picks the
 * coordinate sources, then GenerateImage draws and saves. The clickable color table is rebuilt on
 * every request, because dynamically added rows are not restored from view state.
 */
#define DEBUG
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Reflection;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;


namespace Chapter20 {
    public class WebForm2 : System.Web.UI.Page {
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstStringPlace;
		protected System.Web.UI.WebControls.DropDownList drpdnlstStringFonts;
		protected System.Web.UI.WebControls.DropDownList drpdnlstStringFontSize;
		protected System.Web.UI.WebControls.ImageButton ImageButton1;
		protected System.Web.UI.WebControls.DropDownList drpdnlstOverAlpha;
		protected System.Web.UI.WebControls.TextBox txtOverRotate;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RangeValidator RangeValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.Table tablColors;
		protected System.Web.UI.WebControls.Label lblSelectedColor;
		protected System.Web.UI.WebControls.TextBox txtSelectedColor;
		protected System.Web.UI.WebControls.TextBox txtOverPercent;
		protected System.Web.UI.WebControls.RangeValidator RangeValidator2;
		protected System.Web.UI.WebControls.Button btnSubmit;
		protected System.Web.UI.WebControls.ImageButton imgbtnOver;
		protected System.Web.UI.WebControls.CheckBox chkboxOverHAuto;
		protected System.Web.UI.WebControls.CheckBox chkboxOverVAuto;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnOpenOverManagerWin;
		protected System.Web.UI.HtmlControls.HtmlInputHidden hiddenOverImage;
		protected System.Web.UI.WebControls.LinkButton lnkbtnChangeOverImage;
		protected System.Web.UI.WebControls.Image Image1;
		protected System.Web.UI.WebControls.Image Image2;
		protected System.Web.UI.WebControls.TextBox txtAppendString;

		private void Page_Load(object sender, System.EventArgs e) {
			if (!IsPostBack) {
				// 선택 색상 초기화
				Type myType=typeof(Color);
				PropertyInfo[] pis=myType.GetProperties();
				TableRow tabRow=null;
				int count=0;
				int max=pis.Length;
				foreach (PropertyInfo pi in pis)
					if (pi.PropertyType.Name=="Color") {
						if (count%15==0) {
							tabRow=new TableRow();
							tablColors.Rows.Add(tabRow);
						}
						TableCell tabCell=new TableCell();
						tabCell.Width=7;
						tabCell.Height=7;
						tabCell.BackColor=Color.FromName(pi.Name);
						tabCell.Attributes["onclick"]="document.all['"+lblSelectedColor.ClientID+"'].style.backgroundColor=this.style.backgroundColor;document.all['"+txtSelectedColor.ClientID+"'].value='"+pi.Name+"'";
						if (count==max-1)
							tabCell.ColumnSpan=count%15;
						tabRow.Cells.Add(tabCell);
						count++;
					}
				
				//폰트 콤보박스 바인딩
				InstalledFontCollection ifc=new InstalledFontCollection();
				FontFamily[] fonts=ifc.Families;
				ArrayList dataSource=new ArrayList();
				foreach(FontFamily font in fonts)
					dataSource.Add(font.Name);
				drpdnlstStringFonts.DataSource=dataSource;
				drpdnlstStringFonts.DataBind();
				
				// 폰트 크기 초기화
				for (int i=5; i<50; i++)
					drpdnlstStringFontSize.Items.Add(i.ToString());
				// Items start at 5, so index 10 selects a font size of 15.
				drpdnlstStringFontSize.SelectedIndex=10;

				// 대비 초기화
				for (int i=1; i<=100; i++)
					drpdnlstOverAlpha.Items.Add(i.ToString());
				// Items run from 1, so index 69 selects 70 percent opacity.
				drpdnlstOverAlpha.SelectedIndex=69;

				// Submitting and clicking the overlay are blocked until ImageButton1 has been
				// clicked once, because that click is what first stores overXY in ViewState for
				// Apply(2) and Apply(3) to read.
				btnSubmit.Enabled=false;
				imgbtnOver.Attributes["disabled"]="true";
				// The value -1 marks a text position that has not been clicked yet, and
				// GenerateImage centers the text on that axis.
				ViewState["overStringPosXY"]=new int[]{-1, -1};
				ViewState["overStringMethod"]=1;
				hiddenOverImage.Value="Over1.gif";
				btnOpenOverManagerWin.Disabled=true;
			}
		}
		protected override void OnInit(EventArgs e) {
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent() {    
			this.imgbtnOver.Click += new System.Web.UI.ImageClickEventHandler(this.imgbtnOver_Click);
			this.btnSubmit.Click += new System.EventHandler(this.btnSubmit_Click);
			this.ImageButton1.Click += new System.Web.UI.ImageClickEventHandler(this.ImageButton1_Click);
			this.lnkbtnChangeOverImage.Click += new System.EventHandler(this.lnkbtnChangeOverImage_Click);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Page_PreRender);
		}
		/// <summary>
		/// Enables the other controls, since overXY now exists in ViewState.
		/// </summary>
		private void ImageButton1_Click(object sender, System.Web.UI.ImageClickEventArgs e) {
			Apply(1);
			btnSubmit.Enabled=true;
			btnOpenOverManagerWin.Disabled=false;
			imgbtnOver.Attributes.Remove("disabled");
		}
		private void btnSubmit_Click(object sender, System.EventArgs e) {
			Apply(2);
		}
		private void imgbtnOver_Click(object sender, System.Web.UI.ImageClickEventArgs e) {
			Apply(3);
		}
		private void lnkbtnChangeOverImage_Click(object sender, System.EventArgs e) {
			// The hidden field holds the bare overlay file name, and it is set outside this
			// code-behind before this postback.
			imgbtnOver.ImageUrl="./Image/Sale/"+hiddenOverImage.Value;
			Apply(2);
		}
		/// <summary>
		/// buttonNum picks where the coordinates come from. With 1, the overlay position comes from
		/// this click on the large preview. With 2, both positions are reused from ViewState. With
		/// 3, the text position comes from the click on the overlay button. The overlay position
		/// and other values are then sent to GenerateImage and written back to ViewState.
		/// </summary>
		private void Apply(int buttonNum) {
			// This fixed text is drawn beside the user's text.
			string percentStr="25";
			string appendString=txtAppendString.Text;
			int stringPlace=int.Parse(rdobtnlstStringPlace.SelectedItem.Value);
			string stringColor=txtSelectedColor.Text;
			string stringFont=drpdnlstStringFonts.SelectedItem.Value;
			string stringSize=drpdnlstStringFontSize.SelectedItem.Value;
			string overImage=hiddenOverImage.Value;
			int[] overXY=null;
			int[] overStringPosXY;
			bool overStringHAuto=chkboxOverHAuto.Checked;
			bool overStringVAuto=chkboxOverVAuto.Checked;
			
			if (buttonNum==1) {	// ImageButton1을 클릭할 경우
				overXY=Request.MapImageCoordinates(ImageButton1.UniqueID);
				overStringPosXY=(int[])ViewState["overStringPosXY"];
			}
			else if (buttonNum==2) { // btnSubmit을 클릭할 경우
				overXY=(int[])ViewState["overXY"];
				overStringPosXY=(int[])ViewState["overStringPosXY"];
			}
			else {	// imgbtnOver을 클릭할 경우
				overXY=(int[])ViewState["overXY"];
				overStringPosXY=Request.MapImageCoordinates(imgbtnOver.UniqueID);
			}
			// An empty or non-numeric field falls back to 0 degrees of rotation, 100 percent
			// opacity and 100 percent size, in that order below.
			int overRotate;
			try {
				overRotate=int.Parse(txtOverRotate.Text);
			}
			catch {
				overRotate=0;
			}
			int overAlpha;
			try {
				overAlpha=int.Parse(drpdnlstOverAlpha.SelectedItem.Value);
			}
			catch {
				overAlpha=100;
			}
			int overPercent;
			try {
				overPercent=int.Parse(txtOverPercent.Text);
			}
			catch {
				overPercent=100;
			}
			// A Ticks-based name gives each generated set new URLs. The suffixes _0, _1 and _2
			// match the three sample images drawn by GenerateImage in that order.
			string resultImageName=DateTime.Now.Ticks.ToString();
			ImageButton1.ImageUrl="CompositionImage"+resultImageName+"_0.gif";
			Image1.ImageUrl="CompositionImage"+resultImageName+"_1.gif";
			Image2.ImageUrl="CompositionImage"+resultImageName+"_2.gif";
			GenerateImage(percentStr, appendString, stringPlace, stringColor, stringFont, stringSize, overImage, overXY, overRotate, overAlpha, overPercent, overStringPosXY, overStringHAuto, overStringVAuto, resultImageName);
			ViewState["overStringHAuto"]=overStringHAuto;
			ViewState["overStringVAuto"]=overStringVAuto;
			ViewState["overStringPosXY"]=overStringPosXY;
			ViewState["overXY"]=overXY;
		}
		private void GenerateImage(string percentStr, string appendString, int stringPlace, string stringColor, string stringFont, string stringSize, string overImage, int[] overXY, int overRotate, int overAlpha, int overPercent, int[] overStringPosXY, bool overStringHAuto, bool overStringVAuto, string resultImageName) {
			Bitmap baseSrc=new Bitmap(Page.MapPath("./Image/SampleBaseL.jpg"));
			string overDir=Path.GetFullPath(Page.MapPath("./Image/Sale/"));
			if (!overDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
				overDir+=Path.DirectorySeparatorChar;
			// The overlay name is resolved to a full path and must begin with the sale folder
			// path, compared without regard to case, or an ArgumentException is thrown before any
			// file is opened.
			string overPath=Path.GetFullPath(Path.Combine(overDir, overImage));
			if (String.Compare(overPath, 0, overDir, 0, overDir.Length, true)!=0)
				throw new ArgumentException("Image file is not in the sale image folder.", "overImage");
			Bitmap over=new Bitmap(overPath);
			// All scaling is measured against the large sample's width, so the large image gets a
			// factor of 1.
			int baseWidth=baseSrc.Width; // SampleBaseL.jpg의 원래 폭
			string[] sampleImage={"SampleBaseL.jpg", "ProdImgM_00004.jpg", "ProdImgS_00010.jpg"};
			for (int i=0; i<3; i++) {
				baseSrc=new Bitmap(Page.MapPath("./Image/"+sampleImage[i]));
				Graphics g=Graphics.FromImage(baseSrc);

				// For example, if a smaller sample is half as wide as the large one, a click at
				// (100, 60) on the large preview becomes a shift of (50, 30).
				float scaleValue=(float)baseSrc.Width/baseWidth;
				g.ScaleTransform(scaleValue, scaleValue, MatrixOrder.Append);
					// 원래 크기와 현재 크기의 비례에 맞도록 대비 이미지의 크기 재조정
				float overScale=overPercent/100.0f;
				// Each transform is appended, so the overlay is scaled first, then shifted, then
				// rotated about the canvas origin. The shift is therefore not shrunk by
				// overPercent.
				g.ScaleTransform(overScale, overScale, MatrixOrder.Append);
					// 대비 이미지의 크기 비율 적용

				int overWidth1=(int)(overXY[0]*scaleValue); // 원래 이미지의 X 이동값
				int overHeight1=(int)(overXY[1]*scaleValue); // 원래 이미지의 Y 이동값

				g.TranslateTransform(overWidth1, overHeight1, MatrixOrder.Append);
					// 이동값을 적용하여 출력할 위치로 이동

				// 대비를 조절하는 부분
				ColorMatrix colorMatrix=new ColorMatrix();
				colorMatrix.Matrix00=1.0F;
				colorMatrix.Matrix11=1.0F;
				colorMatrix.Matrix22=1.0F;
				// Only the alpha row differs from the identity, so colors are kept and opacity is
				// multiplied by overAlpha/100. For example, 70 gives 0.7.
				colorMatrix.Matrix33=overAlpha/100.0F;
				colorMatrix.Matrix44=1.0F;

				ImageAttributes imageAttributes=new ImageAttributes();
				imageAttributes.SetColorMatrix(colorMatrix);
				Color colorLow=Color.FromArgb(255, 255, 255);
				Color colorHigh=Color.FromArgb(255, 255, 255);
				// Low and high are both pure white, so only exactly white pixels of the overlay
				// become transparent.
				imageAttributes.SetColorKey(colorLow, colorHigh);
				g.RotateTransform(overRotate, MatrixOrder.Append);	// 회전
				g.CompositingMode=CompositingMode.SourceOver;	// 하얀부분은 투명으로
					// 위에서 이동 처리를 했기 때문에 0, 0에 표시
				Rectangle copyRect=new Rectangle(0, 0, over.Width, over.Height);
				g.DrawImage(over, copyRect, 0, 0, over.Width, over.Height, GraphicsUnit.Pixel, imageAttributes);

				FontFamily fontFamily=new FontFamily(stringFont);
				Font font=new Font(fontFamily, int.Parse(stringSize), FontStyle.Bold, GraphicsUnit.Pixel);
				StringFormat strFormat=new StringFormat();
				int x=0;
				int y=0;
				// The text rectangle is drawn under the same transform as the overlay. A stored
				// position of -1, or a checked auto box, leaves that axis at 0 and centers the
				// text inside a box the size of the overlay.
				if (overStringPosXY[0]!=-1 && overStringHAuto==false)
					x=overStringPosXY[0];
				else
					strFormat.Alignment=StringAlignment.Center;
				if (overStringPosXY[1]!=-1 && overStringVAuto==false)
					y=overStringPosXY[1];
				else
					strFormat.LineAlignment=StringAlignment.Center;
				Rectangle strRect=new Rectangle(x, y, over.Width, over.Height);
				SolidBrush brush=new SolidBrush(Color.FromName(stringColor));
				// With stringPlace 1 the user text comes before the fixed text, so "SALE" gives
				// "SALE25". Any other value puts the fixed text first.
				string outputStr=(stringPlace==1) ? appendString+percentStr : percentStr+appendString;
				g.DrawString(outputStr, font, brush, strRect, strFormat);
				
				// Earlier results for this size index are deleted before saving, so only the
				// newest file of each suffix stays in the folder.
				string[] remainFileList=Directory.GetFiles(MapPath("./"), "CompositionImage*_"+i+".gif");
				foreach(string deleteFile in remainFileList)
					File.Delete(deleteFile);
				baseSrc.Save(Page.MapPath("./CompositionImage"+resultImageName+"_"+i+".gif"), ImageFormat.Gif);
				g.Dispose();
			}
			over.Dispose();
			baseSrc.Dispose();
		}
		/// <summary>
		/// Restores the chosen color swatch from the text box on postbacks. It also rebuilds the
		/// same color table that Page_Load builds on the first request, so the table appears on
		/// every response.
		/// </summary>
		private void Page_PreRender(object sender, System.EventArgs e) {
			if (IsPostBack) {
				lblSelectedColor.BackColor=Color.FromName(txtSelectedColor.Text);
				Type myType=typeof(Color);
				PropertyInfo[] pis=myType.GetProperties();
				TableRow tabRow=null;
				int count=0;
				int max=pis.Length;
				foreach (PropertyInfo pi in pis)
					if (pi.PropertyType.Name=="Color") {
						if (count%15==0) {
							tabRow=new TableRow();
							tablColors.Rows.Add(tabRow);
						}
						TableCell tabCell=new TableCell();
						tabCell.Width=7;
						tabCell.Height=7;
						tabCell.BackColor=Color.FromName(pi.Name);
						tabCell.Attributes["onclick"]="document.all['"+lblSelectedColor.ClientID+"'].style.backgroundColor=this.style.backgroundColor;document.all['"+txtSelectedColor.ClientID+"'].value='"+pi.Name+"'";
						if (count==max-1)
							tabCell.ColumnSpan=count%15;
						tabRow.Cells.Add(tabCell);
						count++;
					}
			}
		}
    }
}
