/*
 * Lets users upload GIF or JPG images into the Image/Sale folder and lists that folder's images in
 * a DataList. Both the first request and each accepted upload rebuild the list from the files on
 * disk, so it always reflects the folder's current contents. WebForm2 reads its overlay image from
 * the same relative folder.
 */
using System;
using System.Collections;
using System.IO;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Chapter20 {
    public class OverImageManager : System.Web.UI.Page{
		protected System.Web.UI.WebControls.DataList datlstOverImages;
		protected System.Web.UI.WebControls.Button btnImageUpload;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileOverImage;
    	
		private void Page_Load(object sender, System.EventArgs e) {
			if (!IsPostBack)
				OverImagesDataBind();
		}
		protected override void OnInit(EventArgs e) {
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent(){    
			this.btnImageUpload.Click += new System.EventHandler(this.btnImageUpload_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		private void btnImageUpload_Click(object sender, System.EventArgs e) {
			string filePath=fileOverImage.PostedFile.FileName;
			if (filePath.Trim()!=String.Empty) {
				// Browsers may send a full client path, so only the part after the last slash or
				// backslash is kept. For example, C:\pics\Sale.GIF becomes Sale.GIF and then
				// sale.gif.
				filePath=filePath.Substring(filePath.LastIndexOfAny(new char[]{'\\','/'})+1);
				filePath=filePath.ToLower();
				// The extension test uses the last four characters of the lowercased name, so only
				// names ending in .jpg or .gif are saved.
				if (filePath.Substring(filePath.Length-4)==".jpg" || filePath.Substring(filePath.Length-4)==".gif") {
					fileOverImage.PostedFile.SaveAs(MapPath("./Image/Sale/")+filePath);
					OverImagesDataBind();
				}
			}
		}
		private void OverImagesDataBind() {
			ArrayList fileList=new ArrayList();
			// GIF names are added first and JPG names after them, and each is reduced to its bare
			// file name for binding.
			string[] subFileList=Directory.GetFiles(MapPath("./Image/Sale/"), "*.gif");
			foreach (string subFile in subFileList)
				fileList.Add(subFile.Substring(subFile.LastIndexOf(Path.DirectorySeparatorChar)+1));
			subFileList=Directory.GetFiles(MapPath("./Image/Sale/"), "*.jpg");
			foreach (string subFile in subFileList)
				fileList.Add(subFile.Substring(subFile.LastIndexOf(Path.DirectorySeparatorChar)+1));

			datlstOverImages.DataSource=fileList;
			datlstOverImages.DataBind();
		}
    }
}
