using System;
using System.Data.SqlClient;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Shop 
{
	/// <summary>
	/// ShoppingCartList에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ShoppingCartList : PelvoRa.PortalModuleControl
	{
		private void Page_Load(object sender, System.EventArgs e)
		{
			CommonMethods.PrintMsgBack("아직 준비중 입니다.\\n\\n나머지 완성된 소스는 추후 www.sample-portal.example 사이트의 \\n자료실에 공개하겠습니다.");
		}
		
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
			this.Load += new System.EventHandler(this.Page_Load);
		}
	}
}
