/*
 * Shows one product's detail page: its fields, its option dropdowns, a quantity list, a paged
 * review grid, and buttons to add the product to the cart or post a review. The first request
 * loads everything from ShopDB. Postbacks rely on control state and reload only the reviews. The
 * product id is re-read from the request on every load, so the click and paging handlers, which
 * run after Page_Load, can use it. A new review is posted by a client script that fills a hidden
 * field and then fires the hidden link button's postback.
 */
namespace PelvoRa.Shop 
{
  using System;
  using System.Data;
  using System.Drawing;
  using System.Web;
  using System.Web.UI.WebControls;
  using System.Web.UI.HtmlControls;
  using System.Data.SqlClient;
  using MyWebLibs.Base;
	using MyWebLibs.Database;
	using MyWebLibs.Authentication;
  using MyWebLibs.Utilities;
  using MyWebLibs.ServerControls;
  using PelvoRa.Components;
  
  public abstract class ShopProdDetail : PortalModuleControlEx
  {
    protected System.Web.UI.WebControls.Image imgProduct;
    protected System.Web.UI.WebControls.Label lblName;
    protected System.Web.UI.WebControls.Label lblAccumulation;
    protected System.Web.UI.WebControls.Label lblBrand;
    protected System.Web.UI.WebControls.Label lblWeight;
    protected System.Web.UI.WebControls.Label lblStone;
    protected System.Web.UI.WebControls.Label lblPrice;
    protected System.Web.UI.WebControls.DropDownList drpdnlstQuantity;
    protected System.Web.UI.WebControls.Repeater reptOptions;
    protected PagerSkinGrid pagskngrdReviews;
    protected System.Web.UI.WebControls.HyperLink hyplnkWriteReview;
    protected System.Web.UI.HtmlControls.HtmlTableCell tdReviewPager;
    protected System.Web.UI.WebControls.Label lblDescription;
    protected System.Web.UI.HtmlControls.HtmlInputHidden hiddenNewReview;
    protected System.Web.UI.WebControls.LinkButton lnkbtnWriteReview;
    protected System.Web.UI.WebControls.ImageButton imgbtnAddShoppingCart;

    /// <summary>
    /// Set at the start of every Page_Load, before any event handler runs. It is -1 when the prodId
    /// parameter cannot be read as an int.
    /// </summary>
    private int _prodId;

    private void Page_Load(object sender, System.EventArgs e)
    {
      _prodId = CommonMethods.RequestInt(Request.Params["prodId"], -1);

      if (!IsPostBack)
      {
        ShopDB shopDB = new ShopDB();
        // The reader is advanced once and the columns are read from its first row, so the page
        // expects GetProduct to return a row for this id.
        SqlDataReader dr = shopDB.GetProduct(_prodId);
        dr.Read();

        lblName.Text = dr["Name"].ToString();
        lblDescription.Text = dr["Description"].ToString();
        lblPrice.Text = dr["Price"].ToString().ToString(new System.Globalization.NumberFormatInfo());
        lblWeight.Text = dr["Weight"].ToString();
        lblStone.Text = dr["Stone"].ToString();
        imgProduct.ImageUrl = "/Shop/Images/Products/" + ShopMethods.GetImageMNameByIDataRecord(dr);
        dr.Close();


        // Binding the repeater raises reptOptions_ItemDataBound once per option row, which fills
        // that row's own dropdown.
        SqlDataReader options = shopDB.GetProductOptList(_prodId);
        reptOptions.DataSource = options;
        reptOptions.DataBind();
        options.Close();

        // Item text is the number with a unit suffix and the value is the bare number, so index 0
        // is quantity 1 and index 19 is quantity 20.
        for (int i = 1; i <= 20; i++)
          drpdnlstQuantity.Items.Add(new ListItem(i + "개", i.ToString()));
        drpdnlstQuantity.SelectedIndex = 0;

        ReviewDataBind();
        // The product name from the label is passed to the client OpenReviewWrite call.
        hyplnkWriteReview.NavigateUrl = "javascript:OpenReviewWrite('" + lblName.Text + "')";
        
      }//if(!IsPostBack)

      // ... 아래 코드는 postback이든 아니든 반드시 수행이 되어야 함!
      // 이 페이지에서 글을 쓰면 새로운 리뷰를 구하고 현재페이지에 보여주는데
      // postback만 체크하면 아래 코드들이 실행되지 않음
      // 따라서 postback을 체크하지 말아야 함!
      string strScript;
      // The doubled braces survive String.Format as single braces. {0} becomes the hidden field's
      // client id and {1} becomes the postback call for lnkbtnWriteReview. Calling AddNewReview
      // therefore stores the text and posts back to lnkbtnWriteReview_Click.
      strScript = @"
<script language=""javascript"">
<!--
function AddNewReview(newReview)
{{
	document.getElementById('{0}').value = newReview;
	{1};
}}
//-->
</script>
";
      
      strScript = String.Format(strScript, hiddenNewReview.ClientID, this.Page.GetPostBackEventReference(lnkbtnWriteReview));
      this.Page.RegisterClientScriptBlock("scriptAddNewReview", strScript);
      // The pager is moved into the table cell on every request, postbacks included, so it stays
      // in place when the grid is rebound.
      tdReviewPager.Controls.Add(pagskngrdReviews.ExportedPager);
    }

    /// <summary>
    /// Queries the whole review list again on every call and binds it at the grid's current page
    /// index. Callers set CurrentPageIndex first.
    /// </summary>
    private void ReviewDataBind()
    {
      ShopDB shopDB = new ShopDB();
      DataSet ds = shopDB.GetReviewList(_prodId);
      pagskngrdReviews.DataSource = ds.Tables[0].DefaultView;
      pagskngrdReviews.DataBind();
    }

    override protected void OnInit(EventArgs e)
    {
      InitializeComponent();
      base.OnInit(e);
    }
		
    private void InitializeComponent()
    {    
      this.reptOptions.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.reptOptions_ItemDataBound);
      this.pagskngrdReviews.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.pagskngrdReviews_PageIndexChanged);
      this.lnkbtnWriteReview.Click += new System.EventHandler(this.lnkbtnWriteReview_Click);
      this.imgbtnAddShoppingCart.Click += new System.Web.UI.ImageClickEventHandler(this.imgbtnAddShoppingCart_Click);
      this.Load += new System.EventHandler(this.Page_Load);
    }

    private void reptOptions_ItemDataBound(object sender, System.Web.UI.WebControls.RepeaterItemEventArgs e)
    {
      // Only data rows carry a DataItem; header, footer and separator items are skipped.
      if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
      {
        // The repeater is bound to a SqlDataReader, so each DataItem is the reader seen as an
        // IDataRecord for the current row.
        int optionId = (int)((IDataRecord)e.Item.DataItem)["OptionId"];
        ShopDB shopDB = new ShopDB();
        DropDownList drpdnOptionDefList = (DropDownList)e.Item.FindControl("drpdnOptionDefList");
        // Each option row runs its own query for its choices. The dropdown shows "Text" and posts
        // back "ID".
        SqlDataReader optionDefs = shopDB.GetProductOptionDefList(optionId);
        drpdnOptionDefList.DataSource = optionDefs;
        drpdnOptionDefList.DataTextField = "Text";
        drpdnOptionDefList.DataValueField = "ID";
        drpdnOptionDefList.DataBind();
        optionDefs.Close();
      }
    }
    private void lnkbtnWriteReview_Click(object sender, System.EventArgs e)
    {
      // write review
      string newReview = hiddenNewReview.Value;
      ShopDB shopDB = new ShopDB();
      // Stores the review under the authenticated user name, together with the "Name" value from
      // the usersInfo cookie.
      shopDB.AddReview(_prodId, Page.User.Identity.Name, Request.Cookies["usersInfo"]["Name"].ToString(), newReview);

      // 다시 새로운 DataSet을 구해서 바인드시킴.
      ReviewDataBind();
    }

    private void pagskngrdReviews_PageIndexChanged(object source, DataGridPageChangedEventArgs e)
    {
      // The grid's data source is not kept between requests, so the new page index only takes
      // effect after ReviewDataBind queries the reviews again.
      pagskngrdReviews.CurrentPageIndex = e.NewPageIndex;
      ReviewDataBind();
    }
    private void imgbtnAddShoppingCart_Click(object sender, System.Web.UI.ImageClickEventArgs e)
    {
      ShopDB shopDB = new ShopDB();
      string shoppingCartId = shopDB.GetShoppingCartId();
      // The quantity is the selected index plus one, matching the 1 to 20 item list. For example,
      // index 4 gives quantity 5.
      int shoppingCartItemId = shopDB.AddShoppingCart(shoppingCartId, drpdnlstQuantity.SelectedIndex + 1, _prodId);

      // Each repeater row holds one option. The chosen definition ID in that row's dropdown is
      // attached to the cart item id returned above.
      foreach (RepeaterItem rp in reptOptions.Items)
      {
        DropDownList drpdnOptionDefList = (DropDownList)rp.FindControl("drpdnOptionDefList");
        shopDB.AddShoppingCartOption(shoppingCartItemId, Convert.ToInt32(drpdnOptionDefList.SelectedItem.Value));
      }

      Response.Redirect(GetLink("쇼핑장바구니"));
    }
  }
}
