/*
 * Fills the review form's labels with the product name from the prodName request parameter and the
 * user's name from the usersInfo cookie, HTML-encoding both.
 */
namespace PelvoRa.Shop 
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using MyWebLibs.Base;
	using MyWebLibs.Database;
	using MyWebLibs.Authentication;
	using MyWebLibs.Utilities;
	using PelvoRa.Components;

  public class ShopReviewWrite : System.Web.UI.Page
  {
    protected System.Web.UI.WebControls.Label lblProductName;
    protected System.Web.UI.WebControls.Label lblUserName;

    private void Page_Load(object sender, System.EventArgs e)
    {
      // prodName falls back to an empty string when the parameter is absent.
      lblProductName.Text = Server.HtmlEncode(MyWebLibs.Utilities.CommonMethods.RequestStr(Request.Params["prodName"], ""));
      lblUserName.Text = Server.HtmlEncode(Request.Cookies["usersInfo"]["Name"].ToString());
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
