/*
 * Edits how an overlay image is placed on the shop's sample pictures, for the kind given in the
 * query string ("B" uses the Best folder, anything else the Recom folder). InitEnv loads the saved
 * settings, or defaults when none exist. Clicking the preview ImageButton takes the overlay
 * position from the click, and Confirm then calls GenerateImage to composite the overlay onto
 * three base sizes and write them as GIFs. ViewState carries kind, the overlay coordinates and the
 * reference width between postbacks. btnApply stores them with ShopDB and redirects.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Base;
using MyWebLibs.Database;
using MyWebLibs.Authentication;
using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Shop 
{
  public abstract class ShopSetUpBothDaltavan : PortalModuleControlEx
  {
    protected System.Web.UI.WebControls.TextBox txtOverRotate;
    protected System.Web.UI.WebControls.RangeValidator RangeValidator1;
    protected System.Web.UI.WebControls.DropDownList drpdnlstOverAlpha;
    protected System.Web.UI.WebControls.TextBox txtOverPercent;
    protected System.Web.UI.WebControls.RangeValidator RangeValidator2;
    protected System.Web.UI.WebControls.Button btnSubmit;
    protected System.Web.UI.WebControls.Button btnApply;
    protected System.Web.UI.WebControls.ImageButton ImageButton1;
    protected System.Web.UI.WebControls.Image Image1;
    protected System.Web.UI.WebControls.Image Image2;
    protected System.Web.UI.WebControls.LinkButton lnkbtnChangeOverImage;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hiddenOverImage;
    protected System.Web.UI.WebControls.Image imgOver;
    protected System.Web.UI.WebControls.Button btnReset;
    protected System.Web.UI.HtmlControls.HtmlInputButton btnOpenOverManagerWin;

    
    /// <summary>
    /// kind is read only on the first request and kept in ViewState. Every later handler reads it
    /// from there, and a missing kind stops the page with an exception.
    /// </summary>
    private void Page_Load(object sender, System.EventArgs e)
    {
      if(!IsPostBack)
      {
        string kind = Request.QueryString["kind"];
        if(kind == null) throw new Exception("GET 파라메터로 kind가 전달되지 않았습니다.");
        ViewState["kind"] = kind;

        // Alpha choices run from 1 to 100, so an item's index is its value minus one.
        for(int i=1; i<=100; i++) drpdnlstOverAlpha.Items.Add(i.ToString());

        InitEnv();
      }
    }
    
    override protected void OnInit(EventArgs e)
    {
      InitializeComponent();
      base.OnInit(e);
    }
		private void InitializeComponent()
		{    
      this.ImageButton1.Click += new System.Web.UI.ImageClickEventHandler(this.ImageButton1_Click);
      this.btnSubmit.Click += new System.EventHandler(this.btnSubmit_Click);
      this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
      this.btnReset.Click += new System.EventHandler(this.btnReset_Click);
      this.lnkbtnChangeOverImage.Click += new System.EventHandler(this.lnkbtnChangeOverImage_Click);
      this.Load += new System.EventHandler(this.Page_Load);
    }

    #region event handlers
    /// <summary>
    /// A preview click supplies the overlay position. Only after that are save, apply and the
    /// overlay manager enabled, which InitEnv keeps off when nothing is stored.
    /// </summary>
    private void ImageButton1_Click(object sender, System.Web.UI.ImageClickEventArgs e)
    {
      Confirm(1);   // 프리뷰 버튼을 누른 것이므로 1

      btnSubmit.Enabled = true;
      btnOpenOverManagerWin.Disabled = false;
      btnApply.Enabled = true;
    }

    private void btnSubmit_Click(object sender, System.EventArgs e)
    {
      Confirm(2);
    }

    private void lnkbtnChangeOverImage_Click(object sender, System.EventArgs e)
    {
      // Shows the overlay file now named in hiddenOverImage and regenerates the composites at the
      // stored coordinates.
      if(ViewState["kind"].ToString() == "B")
        imgOver.ImageUrl = "/Shop/Images/Best/" + hiddenOverImage.Value;
      else
        imgOver.ImageUrl = "/Shop/Images/Recom/" + hiddenOverImage.Value;
      Confirm(2);
    }

    private void btnReset_Click(object sender, System.EventArgs e)
    {
      InitEnv();
    }

    private void btnApply_Click(object sender, System.EventArgs e)
    {
      string overImage;
      overImage = hiddenOverImage.Value;
      // Both values were put in ViewState by Confirm and GenerateImage, or by InitEnv when the
      // settings were loaded.
      int[] overXY = (int[])ViewState["overXY"];
      int[] overStringPosXY = (int[])ViewState["overStringPosXY"];
      int originalSize = (int)ViewState["originalSize"];

      int overRotate;
      int overAlpha;
      int overPercent;

      string kind = ViewState["kind"].ToString();

      try
      {
        // Input that is not a valid number falls back to 0 for rotation, 100 for alpha and 100 for
        // percent, the same defaults Confirm uses.
        overRotate = int.Parse(txtOverRotate.Text);
      }
      catch
      {
        overRotate = 0;
      }
      try
      {
        overAlpha = int.Parse(drpdnlstOverAlpha.SelectedItem.Value);
      }
      catch
      {
        overAlpha = 100;
      }
      try
      {
        overPercent = int.Parse(txtOverPercent.Text);
      }
      catch
      {
        overPercent = 100;
      }

      //db에 저장... 
      ShopDB shopDB = new ShopDB();
      shopDB.SaveDaltavanImageInfo(kind, "", -1, "", "",
                                    -1, overImage, 
                                    overXY[0], overXY[1], overRotate, overAlpha, overPercent,
                                    -1,	-1, false, false, originalSize);								
      //메인으로 이동...
      Response.Redirect(GetLink("쇼핑메인"));
    }

    #endregion

    /// <summary>
    /// Loads the stored overlay settings for the current kind into the controls and ViewState. When
    /// nothing is stored, it applies defaults and marks the coordinates as -1.
    /// </summary>
    private void InitEnv()
    {
      int[] overXY = new int[2];
      string overAlpha;
      
      string kind = ViewState["kind"].ToString();

      ShopDB shopDB = new ShopDB();
      SqlDataReader dr = shopDB.GetDaltavanImageInfo(kind);
      if(dr.Read())
      {
        hiddenOverImage.Value	= dr["overImage"].ToString();
        overXY[0]				= (int)dr["overCoordX"];
        overXY[1]				= (int)dr["overCoordY"];
        ViewState["overXY"]		= overXY;
        txtOverRotate.Text		= dr["overRotate"].ToString();
        overAlpha				= dr["overAlpha"].ToString();
        drpdnlstOverAlpha.SelectedIndex = drpdnlstOverAlpha.Items.IndexOf(drpdnlstOverAlpha.Items.FindByValue(overAlpha));
        txtOverPercent.Text		= dr["overPercent"].ToString();
        ViewState["originalSize"]= (int)dr["originalSize"];
      }
      else
      {
        hiddenOverImage.Value	= "Over1.gif";
        overXY[0]				= overXY[1] = -1;
        ViewState["overXY"]		= overXY;
        txtOverRotate.Text		= "";
        // Index 69 selects the item "70", so the default alpha is 70.
        drpdnlstOverAlpha.SelectedIndex = 69;
        txtOverPercent.Text		= "";
        ViewState["originalSize"]= -1;
      }
      dr.Close();

      if(kind == "B")
        imgOver.ImageUrl = "/Shop/Images/Best/" + hiddenOverImage.Value;
      else
        imgOver.ImageUrl = "/Shop/Images/Recom/" + hiddenOverImage.Value;

      
      //유일하게 xy좌표만 해당칸에 -1 저장해놨으므로 이것으로 판단함
      if(overXY[0] == -1) 
      {// db에 저장된 값이 없었으므로...
        btnSubmit.Enabled = false;
        btnOpenOverManagerWin.Disabled = true;
        btnApply.Enabled = false;
      }
      else
      {
        // Saved coordinates already exist in ViewState, so the composites are rebuilt from them
        // straight away.
        Confirm(2);
        btnSubmit.Enabled = true;
        btnOpenOverManagerWin.Disabled = false;
        btnApply.Enabled = true;
      }
    }

    #region other methods
    /// <summary>
    /// Mode 1 takes the overlay position from the click on ImageButton1. Mode 2 and any other mode
    /// reuse the coordinates kept in ViewState.
    /// </summary>
    private void Confirm(int buttonNum)
    {
      // 필요한 값들 받아옴
      string overImage;
      overImage = hiddenOverImage.Value;

      int[] overXY = null;
      if(buttonNum == 1)      // 쇼핑몰 이미지의 onClick이벤트에서 호출되었을 때 so Get Image Click Coordinate
        overXY = Request.MapImageCoordinates(ImageButton1.UniqueID);
      else if(buttonNum == 2) // submit onClick에 등록된 핸들러에서 호출되었을 때 so get value from ViewState
        overXY = (int[])ViewState["overXY"];
      else                    // 나머지의 경우 ImageButton1의 onClick이벤트가 먼저 호출되었다고 생각할 수 있으므로...
        overXY = (int[])ViewState["overXY"];

      int overRotate;
      try{overRotate = int.Parse(txtOverRotate.Text);}
      catch{overRotate = 0;}
      int overAlpha;
      try{overAlpha = int.Parse(drpdnlstOverAlpha.SelectedItem.Value);}
      catch{overAlpha = 100;}
      int overPercent;
      try{overPercent = int.Parse(txtOverPercent.Text);}
      catch{overPercent = 100;}

      // 고유한 이름으로 합성이미지 저장
      string resultImageName = System.DateTime.Now.Ticks.ToString();

      string kind = ViewState["kind"].ToString();
      // The URLs are set before the files exist. GenerateImage writes suffixes _0, _1 and _2 under
      // the same name in the same request.
      ImageButton1.ImageUrl = "/Shop/Images/CompositionImage" + resultImageName + kind + "_0.gif"; //일단 프리뷰해서 보여주고
      Image1.ImageUrl = "/Shop/Images/CompositionImage" + resultImageName + kind + "_1.gif";  //일단 프리뷰해서 보여주고
      Image2.ImageUrl = "/Shop/Images/CompositionImage" + resultImageName + kind + "_2.gif";  //일단 프리뷰해서 보여주고

      // 위에서 구한 값들을 가지고 이미지를 합성함
      GenerateImage(overImage, overXY, overRotate, overAlpha, overPercent, resultImageName);

      // ViewState에 저장
      ViewState["overXY"] = overXY;
    }

    private void GenerateImage(string overImage,  int[] overXY,  
                            int overRotate,  int overAlpha, int overPercent, 
                            string resultImageName)
    {
      string kind = ViewState["kind"].ToString();

      Bitmap objBitmap = new Bitmap(Page.MapPath("/Shop/Images/SampleBaseL.gif"));
      Bitmap overBitmap;
      if(kind == "B")
        overBitmap = new Bitmap(Page.MapPath("/Shop/Images/Best/" + overImage));
      else
        overBitmap = new Bitmap(Page.MapPath("/Shop/Images/Recom/" + overImage));

      // The width of the large base GIF is the reference size that the coordinates are measured
      // against. It is kept for btnApply to store.
      int originalSize = objBitmap.Width;
      ViewState["originalSize"] = originalSize;

      string[] baseImages = {"SampleBaseL.jpg", "SampleBaseM.jpg", "SampleBaseS.jpg"};

      for(int i=0; i<3; i++)
      {
        // The loop draws onto the large, medium and small JPEG bases in turn and writes each
        // result as a GIF.
        objBitmap = new Bitmap(Page.MapPath("/Shop/Images/" + baseImages[i]));
        Graphics gr;
        gr = Graphics.FromImage(objBitmap);
        gr.ResetTransform();
        // Example: a base 300 pixels wide with a reference of 600 gives scale 0.5, so a click at
        // (100, 40) becomes (50, 20) and the overlay is drawn at half size.
        float scaleVal = (float)objBitmap.Width / (float)originalSize;
        gr.ScaleTransform(scaleVal, scaleVal);      // 원래 기준이었던 600size과 다른 사이즈는 비율로 변형!!!
                                                    // 즉, 다른 사이즈에 대해서도 원래의 size에 따라 만들어진 오버이미지의 설정값이 적용됨!

        float overScalePercent = (float)overPercent/100;
        // Prepend applies the percent scale to the overlay before the size scale. Append adds the
        // translation last, in pixels of this base.
        gr.ScaleTransform(overScalePercent, overScalePercent, MatrixOrder.Prepend);

        int overPosX = (int)(overXY[0]*scaleVal);
        int overPosY = (int)(overXY[1]*scaleVal);
        gr.TranslateTransform(overPosX, overPosY, MatrixOrder.Append);

        // 알파블랜딩(0 <= alpha=overAlpha/100 <= 1)
        ColorMatrix objColorMatrix = new ColorMatrix();
        objColorMatrix.Matrix00 = 1;
        objColorMatrix.Matrix11 = 1;
        objColorMatrix.Matrix22 = 1;
        // Only the alpha channel is scaled. For example, alpha 70 multiplies each overlay pixel's
        // opacity by 0.7.
        objColorMatrix.Matrix33 = (float)overAlpha/100;
        objColorMatrix.Matrix44 = 1;
        ImageAttributes objImageAttributes = new ImageAttributes();
        objImageAttributes.SetColorMatrix(objColorMatrix);
      
        Color keyColor = System.Drawing.Color.FromArgb(255, 255, 255);
        Color keyColor2 = System.Drawing.Color.FromArgb(255, 255, 255);
        // With both key bounds pure white, only exactly white overlay pixels become transparent.
        objImageAttributes.SetColorKey(keyColor, keyColor2);	// 투명색 지정, 그러나 해당 괄호 내의 표현식에 한해서만
      
        // RotateTransform prepends by default, so the overlay turns by overRotate degrees around
        // its own top-left corner before the scaling and translation.
        gr.RotateTransform(overRotate);    // Horizontal rotation
        gr.CompositingMode = CompositingMode.SourceOver;
        Rectangle drect = new Rectangle(0, 0, overBitmap.Width, overBitmap.Height);
        gr.DrawImage(overBitmap, drect, 0, 0, overBitmap.Width, overBitmap.Height, GraphicsUnit.Pixel, objImageAttributes);
      
        // delete previous results
        string path = Request.MapPath(@"/Shop/Images/");
        // Earlier composites of this kind and size index are removed before the new file is saved,
        // leaving one per size.
        string[] filenames = Directory.GetFiles(path, @"CompositionImage*" + kind + "_" + i + ".gif");
        foreach(string targetfile in filenames) File.Delete(targetfile);

        objBitmap.Save(this.Page.MapPath("/Shop/Images/CompositionImage" + resultImageName + kind + "_" + 
          i + ".gif"), ImageFormat.Gif);

        gr.Dispose();
      }
      overBitmap.Dispose();
      objBitmap.Dispose();
    }

    #endregion
  }
}
