/*
 * Lists the products of one category, eight per page, reading the category id and the zero-based
 * page number from the request. On every load, postbacks included, it fetches the category's full
 * product table. It copies only the rows for the requested page into an empty table with the same
 * schema. It binds that table to the DataList and builds pager links that point back to this list
 * with a "page" parameter.
 */
namespace PelvoRa.Shop 
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
  using System.Web.UI.HtmlControls;
  using MyWebLibs.Base;
	using MyWebLibs.Database;
	using MyWebLibs.Authentication;
	using MyWebLibs.Utilities;
  using MyWebLibs.ServerControls;
  using PelvoRa.Components;
	
	public abstract class ShopProdList : PortalModuleControlEx
  {
    private const int intPageSize = 8;
    private int _indexId;
    /// <summary>
    /// Zero-based page number. The pager built below writes it into the "page" parameter that
    /// Page_Load reads.
    /// </summary>
    private int _page;
    protected System.Web.UI.HtmlControls.HtmlTableCell tdPager;
    protected System.Web.UI.WebControls.DataList datlstProducts;

    private void Page_Load(object sender, System.EventArgs e)
    {
      _indexId = CommonMethods.RequestInt(Request.Params["indexId"], -1);
      _page = CommonMethods.RequestInt(Request.Params["page"], 0);
      BindDataGrid();
    }

    //각각의 DataSet의 Tables[0].DefaultView를 DataGrid의 DataSource를 설정하고 DataGrid의 DataBind()시킴.
    private void BindDataGrid()
    {
      DataTable dt, dt2;
      DataRow dr;

      ShopDB shopDB = new ShopDB();
      dt = shopDB.GetProductListByIndexId(_indexId).Tables[0];
      // A second query is made only for its schema. Clone copies the columns without any rows, so
      // dt2 starts empty.
      dt2 = shopDB.GetProductListByIndexId(_indexId).Tables[0].Clone();

      int pageFirst, recordcount = dt.Rows.Count;
        
      // Example with 19 products: page 2 gives first = 16 and pageLast = min(24, 19) = 19, so rows
      // 16 to 18 are copied. A page past the end gives first >= recordcount, and the loop adds
      // nothing.
      int first = _page * intPageSize; 
      int pageLast = (first + intPageSize <= recordcount) ? (first + intPageSize) : recordcount;
      for(pageFirst = first; pageFirst < pageLast; pageFirst++)
      {
        // Only these columns are copied. Any other column of the clone stays at its default in the
        // paged rows.
        dr = dt2.NewRow();
        dr["ID"] = dt.Rows[pageFirst]["ID"];
        dr["Name"] = dt.Rows[pageFirst]["Name"];
        dr["Price"] = dt.Rows[pageFirst]["Price"];
        dr["DiscountPercent"] = dt.Rows[pageFirst]["DiscountPercent"];
        dr["Absence"] = dt.Rows[pageFirst]["Absence"];
        dr["Recommendation"] = dt.Rows[pageFirst]["Recommendation"];
        dr["BestImageGenerated"] = dt.Rows[pageFirst]["BestImageGenerated"];
        dr["SaleImageGenerated"] = dt.Rows[pageFirst]["SaleImageGenerated"];
        dr["RecomImageGenerated"] = dt.Rows[pageFirst]["RecomImageGenerated"];
        dr["BestImageTail"] = dt.Rows[pageFirst]["BestImageTail"];
        dr["SaleImageTail"] = dt.Rows[pageFirst]["SaleImageTail"];
        dr["RecomImageTail"] = dt.Rows[pageFirst]["RecomImageTail"];
        dt2.Rows.Add(dr);
      }

      datlstProducts.DataSource = new DataView(dt2);
      datlstProducts.DataBind();

      // The pager gets the total row count, not the page's count, so it can work out how many
      // pages exist.
      ShopMethods.CreatePager(tdPager, 
                              _page, 
                              recordcount, 
                              intPageSize, 
                              10, 
                              GetLink("쇼핑카데고리별제품목록") + "&indexId=" + _indexId,
                              "page");
    }

    override protected void OnInit(EventArgs e)
    {
      InitializeComponent();
      base.OnInit(e);
    }
    
    private void InitializeComponent()
    {    
      this.Load += new System.EventHandler(this.Page_Load);
    }
	}
}
