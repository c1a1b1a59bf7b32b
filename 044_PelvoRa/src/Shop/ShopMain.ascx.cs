using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using PelvoRa.Components;

namespace PelvoRa.Shop
{
	/// <summary>
	///		ShopMain에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ShopMain : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.DataList datlstBestProd;
		protected System.Web.UI.WebControls.DataList datlstRecomProd;

		/// <summary>
		/// Both lists are rebound on every request, postback or not, so they always show current
		/// data.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			BindBestProdGrid();
			BindRecomProdGrid();
		}

		private void BindBestProdGrid()
		{
			ShopDB db = new ShopDB();
			this.datlstBestProd.DataSource = db.GetBestProdectList();
			this.datlstBestProd.DataBind();
		}

		private void BindRecomProdGrid()
		{
			ShopDB db = new ShopDB();
			// Asks for three recommended products.
			this.datlstRecomProd.DataSource = db.GetRcommendationList(3);
			this.datlstRecomProd.DataBind();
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
		///		디자이너 지원에 필요한 메서드입니다. 
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
