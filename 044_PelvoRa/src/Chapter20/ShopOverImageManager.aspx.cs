/*
 * Lists and uploads overlay images in one of three folders under /Shop/Images, chosen by the kind
 * query value. Page_Load resolves the folder into dirName on every request and binds the file list
 * only on the first load. An upload click saves the posted GIF or JPEG into that folder and
 * rebinds, so the new file shows at once.
 */
using System;
using System.Collections;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

using MyWebLibs.Utilities;

namespace Chapter20
{
	/// <summary>
	/// ShopOverImageManager에 대한 요약 설명입니다.
	/// </summary>
	public class ShopOverImageManager : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataList datlstOverImages;
		protected System.Web.UI.WebControls.Button btnImageUpload;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileOverImage;
		/// <summary>
		/// Set in Page_Load on every request, postbacks included, because both the upload handler
		/// and the binder build their paths from it.
		/// </summary>
		protected string dirName = string.Empty;

		private void Page_Load(object sender, System.EventArgs e)
		{
			string kind = Request.QueryString["kind"];
			if (kind == null) throw new Exception("GET 파라메터로 kind가 전달되지 않았습니다.");
			
			// Any kind other than S, B or R leaves dirName empty, so the paths are built with no
			// subfolder name.
			switch(kind)
			{
				case "S":	dirName = "Sale";		break;
				case "B":	dirName = "Best";		break;
				case "R":	dirName = "Recom";		break;
			}
	
			// 초기화
			if (!IsPostBack)
				OverImagesDataBind();
		}
		
		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// 디자인된 웹 폼을 지원하는 데 필요합니다.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다.
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마세요.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnImageUpload.Click += new System.EventHandler(this.btnImageUpload_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnImageUpload_Click(object sender, System.EventArgs e)
		{
			string ServerFileName = fileOverImage.PostedFile.FileName;
			// An empty file box does nothing.
			if (ServerFileName.Trim() != string.Empty)
			{
				// Keeps only the part after the last backslash or slash, so C:\pics\Sale.JPG
				// becomes Sale.JPG. With no separator, -1 + 1 = 0 keeps the whole name.
				ServerFileName = ServerFileName.Substring(ServerFileName.LastIndexOfAny(new char[] {'\\', '/'})+1);
				// Lowercasing first lets .JPG and .GIF pass the extension test, and the file is
				// stored under the lowercase name.
				ServerFileName = ServerFileName.ToLower();
				if (ServerFileName.EndsWith(".jpg") || ServerFileName.EndsWith(".gif"))
				{
					fileOverImage.PostedFile.SaveAs(Server.MapPath(@"/Shop/Images/" + dirName + "/") + ServerFileName);
					OverImagesDataBind();
				}
				else
					CommonMethods.PrintMsgBack("Jpeg나 Gif 형식의 파일만 업로드 가능합니다.");
			}
		}

		private void OverImagesDataBind()
		{
			ArrayList ImageFileNames = new ArrayList();

			// Binds bare file names, GIFs first and then JPEGs.
			string[] GetFileNames = System.IO.Directory.GetFiles(Server.MapPath(@"/Shop/Images/" + dirName + "/"), "*.gif");
			foreach (string GetFileName in GetFileNames)
				ImageFileNames.Add(System.IO.Path.GetFileName(GetFileName));

			GetFileNames = System.IO.Directory.GetFiles(Server.MapPath(@"/Shop/Images/" + dirName + "/"), "*.jpg");
			foreach (string GetFileName in GetFileNames)
				ImageFileNames.Add(System.IO.Path.GetFileName(GetFileName));

			datlstOverImages.DataSource = ImageFileNames;
			datlstOverImages.DataBind();	
		}
	}
}
