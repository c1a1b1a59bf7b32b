/*
 * Builds a two-level category menu: a top repeater of top categories, each holding a nested
 * repeater of its second-level categories. Page_Load creates the shared ShopDB before binding,
 * because the top repeater's ItemDataBound handler uses it to load each nested list. Rows are
 * copied from each data reader into a DataTable, the reader is closed, and a DataView over the
 * table is bound. While the top rows are copied, a running counter numbers them, and its final
 * value is written into a startup script as topCategoryMenuCount.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI.WebControls;

using PelvoRa.Components;

namespace PelvoRa.Shop
{
	/// <summary>
	/// ShopLeftMenu에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ShopLeftMenu : PortalModuleControlEx
	{
		protected Repeater reptTop;

		
		/// <summary>
		/// Counts the top categories as they are copied and gives the rows the numbers 1, 2, 3 and
		/// so on; after binding it equals the number of top categories.
		/// </summary>
		private int _no = 0;
		private ShopDB _db;


		private void Page_Load(object sender, System.EventArgs e)
		{
			// This must be set before the DataBind below, since reptTop_ItemDataBound calls
			// CreateIndexDataSource, which uses this instance.
			_db = new ShopDB();

			reptTop.DataSource = CreateTopDataSource();
			reptTop.DataBind();


			// 자바스크립트에서 사용하기 위해 Script 삽입
			#region JavaScript

			string jsString = @"
<script language=""JavaScript"">
<!--
	topCategoryMenuCount = {0};
//-->
</script>
			";
			// This runs after DataBind, so _no already holds the count: with 4 top categories the
			// script sets topCategoryMenuCount = 4.
			jsString = string.Format(jsString, _no);
			this.Page.RegisterStartupScript("topCategoryMenuCountReplaceScript", jsString);

			#endregion
		}

		private System.Collections.ICollection CreateTopDataSource()
		{
			DataTable dt = new DataTable();
			dt.Columns.Add(new DataColumn("ID", typeof(int)));
			dt.Columns.Add(new DataColumn("Name", typeof(string)));
			dt.Columns.Add(new DataColumn("ImageNameMenu", typeof(string)));
			dt.Columns.Add(new DataColumn("No", typeof(int)));

			SqlDataReader sdr = _db.GetCategoryTopList();

			while(sdr.Read())
			{
				DataRow dr = dt.NewRow();
				dr[0] = sdr["ID"];
				dr[1] = sdr["Name"].ToString();
				dr[2] = sdr["ImageNameMenu"].ToString();
				// The pre-increment makes the first row's number 1.
				dr[3] = ++_no;

				dt.Rows.Add(dr);
			}
			// The reader is closed once all rows are copied, so the repeater binds to the copied
			// table rather than to the reader.
			sdr.Close();

			DataView dv = new DataView(dt);

			return dv;
		}

		private System.Collections.ICollection CreateIndexDataSource(int topId)
		{
			DataTable dt = new DataTable();
			dt.Columns.Add(new DataColumn("ID", typeof(int)));
			dt.Columns.Add(new DataColumn("Name", typeof(string)));
			dt.Columns.Add(new DataColumn("ImageNameMenu", typeof(string)));

			SqlDataReader sdr = _db.GetCategoryIndexList(topId);

			while(sdr.Read())
			{
				DataRow dr = dt.NewRow();
				dr[0] = sdr["ID"];
				dr[1] = sdr["Name"].ToString();
				dr[2] = sdr["ImageNameMenu"].ToString();

				dt.Rows.Add(dr);
			}
			sdr.Close();

			DataView dv = new DataView(dt);

			return dv;
		}

		protected string GetProdListLink(int indexId)
		{
			string prodListUri = GetLink("쇼핑카데고리별제품목록");
			// Appends the second-level id as an extra query parameter to the link that GetLink
			// returns.
			prodListUri += "&indexId=" + indexId;
			
			return prodListUri;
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
			this.reptTop.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.reptTop_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void reptTop_ItemDataBound(object sender, System.Web.UI.WebControls.RepeaterItemEventArgs e)
		{
			// Header, footer and separator rows carry no data item, so only item rows get a nested
			// list.
			if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
			{
				int topId = (int)((DataRowView)e.Item.DataItem)["ID"];
					
				// The nested repeater sits in each item's template and is bound to the
				// second-level categories of that row's top id.
				Repeater reptCategoryIndex = (Repeater)e.Item.FindControl("reptCategoryIndex");
				reptCategoryIndex.DataSource = CreateIndexDataSource(topId);
				reptCategoryIndex.DataBind();
			}
		}
	}
}
