/*
 * Form page for adding a product under the second-level category given in the query string as
 * indexId. The first load remembers where the user came from and fills the brand list. The Write
 * button checks the numeric fields and calls AddProduct with the text fields, the brand and three
 * uploaded images. On success it redirects back, adding topId and indexId to the return address so
 * the listing page can reselect the category.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Shop.Admin
{
	/// <summary>
	/// WriteProduct에 대한 요약 설명입니다.
	/// </summary>
	public class WriteProduct : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox txtName;
		protected System.Web.UI.WebControls.TextBox txtPrice;
		protected System.Web.UI.WebControls.TextBox txtDCPercent;
		protected System.Web.UI.WebControls.CheckBox chkboxAbsence;
		protected System.Web.UI.WebControls.TextBox txtDescription;
		protected System.Web.UI.WebControls.Button btnWrite;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileImageS;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileImageM;
		protected System.Web.UI.WebControls.TextBox txtWeight;
		protected System.Web.UI.WebControls.TextBox txtStone;
		protected System.Web.UI.WebControls.DropDownList drpdnlstBrand;
		protected System.Web.UI.HtmlControls.HtmlInputFile fileImageL;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack)
			{
				// The return address is captured only on the first GET, because on the postback
				// from the Write button the referrer would be this page itself. Without a
				// referrer, the page's own URL is used.
				ViewState["returnUri"] = (Request.UrlReferrer != null) ? Request.UrlReferrer.AbsoluteUri : Request.Url.AbsoluteUri;

				ShopDB db = new ShopDB();
				drpdnlstBrand.DataSource = db.GetBrandList();
				drpdnlstBrand.DataTextField = "Name";
				drpdnlstBrand.DataValueField = "ID";
				drpdnlstBrand.DataBind();
			}
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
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
			this.btnWrite.Click += new System.EventHandler(this.btnWrite_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		//=====================================
		private void btnWrite_Click(object sender, System.EventArgs e)
		{
			// 가격에 문제가 없는지를 체크한다.
			int tmpPrice;
			int tmpDCPercent;
			int tmpWeight;
			try
			{
				// Price, discount and weight are all parsed in this block, and a failure in any of
				// them gives the same message.
				tmpPrice = Convert.ToInt32(txtPrice.Text);
				tmpDCPercent = Convert.ToInt32(txtDCPercent.Text);
				tmpWeight = Convert.ToInt32(txtWeight.Text);
			}
			catch
			{
				CommonMethods.PrintMsgBack("입력하신 가격정보가 올바르지 안습니다.");
				return;
			}
			// 할인율은 100보다 클수 없다.
			if (tmpDCPercent > 100)
			{
				CommonMethods.PrintMsgBack("입력하신 가격정보가 올바르지 안습니다.");
				return;
			}
			
			// index카테고리 번호를 가지고 온다.
			int indexId = CommonMethods.RequestInt(Request.Params["indexId"], -1);
			ShopDB db = new ShopDB();

			// indexId falls back to -1 when the query string has none, and it is passed to
			// AddProduct as read.
			int result = db.AddProduct(indexId, txtName.Text, txtDescription.Text, tmpPrice, tmpDCPercent, chkboxAbsence.Checked, fileImageS.PostedFile, fileImageM.PostedFile, fileImageL.PostedFile, Convert.ToInt32(drpdnlstBrand.SelectedItem.Value), tmpWeight, txtStone.Text);

			switch(result)
			{
				case -2:
					CommonMethods.PrintMsgBack("JPEG 파일만 업로드할 수 있습니다.");
					break;
				case -1:
					CommonMethods.PrintMsgBack("서버 에러!");
					break;
				default:
					// topId is used only for building the redirect address below.
					int topId = CommonMethods.RequestInt(Request.Params["topId"], -1);

					string DestURI = ViewState["returnUri"].ToString();

					// Each id is appended only when the return address lacks it, with ? or &
					// chosen by whether a query string already exists. Example:
					// ShopProductManage.aspx with topId 3 and indexId 7 becomes
					// ShopProductManage.aspx?topId=3&indexId=7. An address that already contains
					// topId= keeps its own value.
					if (DestURI.IndexOf("topId=") == -1)
						if (DestURI.IndexOf("?") == -1)
							DestURI += "?topId=" + topId; 
						else 
							DestURI += "&topId=" + topId;

					if (DestURI.IndexOf("indexId=") == -1)
						if (DestURI.IndexOf("?") == -1)
							DestURI += "?indexId=" + indexId; 
						else 
							DestURI += "&indexId=" + indexId;

					Response.Redirect(DestURI);
					break;
			}
		}
	}
}
