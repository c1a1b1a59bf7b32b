/*
 * Admin page for browsing and editing products by a two-level category. On first load the top
 * category list is bound. When the query string carries both topId and indexId, as WriteProduct
 * sends back after saving, both lists are preselected and the grid is filled; otherwise a
 * placeholder item heads the top list. Picking a top category rebinds the second-level list.
 * Picking a second-level category stores its id in ViewState["IndexID"], which BindDataGrid reads
 * on every rebind. Grid commands set EditItemIndex or the page index and then rebind, and
 * ItemDataBound fills the row in edit mode from a fresh database read.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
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
	/// ShopProductManage에 대한 요약 설명입니다.
	/// </summary>
	public class ShopProductManage : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList drpdnlstTopCategory;
		protected System.Web.UI.WebControls.DropDownList drpdnlstIndexCategory;
		protected System.Web.UI.WebControls.HyperLink hyplnkNewWrite;
		protected System.Web.UI.WebControls.LinkButton lnkbtnModify;
		protected System.Web.UI.WebControls.DataGrid datgrdProdList;

		private void Page_Load(object sender, System.EventArgs e)
		{
			if (!IsPostBack)
			{
				#region subject

				// 최상위 카테고리 얻어오기
				ShopDB db = new ShopDB();
				this.drpdnlstTopCategory.DataSource = db.GetCategoryTopList();
				this.drpdnlstTopCategory.DataTextField = "Name";
				this.drpdnlstTopCategory.DataValueField = "ID";
				this.drpdnlstTopCategory.DataBind();
				
				// 현재 활성 카테고리 얻어오기
				int currentTopId = MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["topId"], -1);
				int currentIndexId = MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["indexId"], -1);

				if (currentTopId != -1 && currentIndexId != -1)
				{

					// 최상위 카테고리에서의 활성목록 선택
					foreach (ListItem li in this.drpdnlstTopCategory.Items)
						if (Convert.ToInt32(li.Value) == currentTopId)
						{
							// Only the first item whose value matches is selected. If none
							// matches, the list keeps its default first item, and that item is
							// what SelectedItem returns when the link below is built.
							li.Selected = true;
							break;
						}

					// 2단계 카테고리 얻어오기
					this.drpdnlstIndexCategory.DataSource = db.GetCategoryIndexList(currentTopId);
					this.drpdnlstIndexCategory.DataTextField = "Name";
					this.drpdnlstIndexCategory.DataValueField = "ID";
					this.drpdnlstIndexCategory.DataBind();

					// 2단계 카테고리에서의 활성목록 선택
					foreach (ListItem li in this.drpdnlstIndexCategory.Items)
						if (Convert.ToInt32(li.Value) == currentIndexId)
						{
							li.Selected = true;
							break;
						}
				
					// This must be stored before BindDataGrid runs, because BindDataGrid takes the
					// category id only from ViewState. Keeping it in ViewState also lets later
					// postbacks (paging, edit, update, delete) rebind the same category.
					ViewState["IndexID"] = currentIndexId;

					// 등록된 제품 불러오기
					BindDataGrid();

					hyplnkNewWrite.Enabled = true;
					// The link carries both ids, so WriteProduct can save under indexId and send
					// both back here, where the branch above reselects them. Example: top 3 and
					// index 7 give WriteProduct.aspx?bypass=true&indexId=7&topId=3.
					hyplnkNewWrite.NavigateUrl = "WriteProduct.aspx?bypass=true&indexId=" + drpdnlstIndexCategory.SelectedItem.Value + "&topId=" + drpdnlstTopCategory.SelectedItem.Value;
				}
				else
				{
					// Value "0" marks the placeholder; the top list's selection handler removes it
					// on the first real choice.
					drpdnlstTopCategory.Items.Insert(0, new ListItem("--- 선택하세요 ---", "0"));
				}
			
				#endregion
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
			this.drpdnlstTopCategory.SelectedIndexChanged += new System.EventHandler(this.drpdnlstTopCategory_SelectedIndexChanged);
			this.drpdnlstIndexCategory.SelectedIndexChanged += new System.EventHandler(this.drpdnlstIndexCategory_SelectedIndexChanged);
			this.datgrdProdList.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.datgrdProdList_PageIndexChanged);
			this.datgrdProdList.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdProdList_CancelCommand);
			this.datgrdProdList.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdProdList_EditCommand);
			this.datgrdProdList.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdProdList_UpdateCommand);
			this.datgrdProdList.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdProdList_DeleteCommand);
			this.datgrdProdList.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.datgrdProdList_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		//====================================================================
		private void BindDataGrid()
		{
			// Reads the category id saved by Page_Load or by the second-level list's handler; the
			// grid lists only that category's products.
			int currentIndexId = (int)ViewState["IndexID"];

			ShopDB db = new ShopDB();
			// The whole product list is fetched on every rebind, and the grid picks out its
			// current page from it.
			this.datgrdProdList.DataSource = db.GetProductListByIndexId(currentIndexId).Tables[0].DefaultView;
			this.datgrdProdList.DataBind();
		}

		private void drpdnlstTopCategory_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The placeholder "0" item is removed on the first real choice; the chosen item stays
			// selected after the shift.
			if (this.drpdnlstTopCategory.Items[0].Value == "0")
			{
				this.drpdnlstTopCategory.Items.RemoveAt(0);
			}

			// 선택된 top카테고리의 하위 index카테고리 얻어오기
			ShopDB db = new ShopDB();
			// The top id is read from the selection that remains after the placeholder was removed
			// above.
			this.drpdnlstIndexCategory.DataSource = db.GetCategoryIndexList(Convert.ToInt32(this.drpdnlstTopCategory.SelectedItem.Value));
			this.drpdnlstIndexCategory.DataTextField = "Name";
			this.drpdnlstIndexCategory.DataValueField = "ID";
			this.drpdnlstIndexCategory.DataBind();
			
			// The second-level list gets its own placeholder, so the user must make a real choice
			// there, which fires its handler, before the grid or the new-product link is
			// refreshed.
			this.drpdnlstIndexCategory.Items.Insert(0, new ListItem("--- 선택하세요 ---", "0"));

			// The link stays disabled until a second-level category is chosen, because it needs an
			// indexId that has not been picked yet.
			hyplnkNewWrite.Enabled = false;
		}

		private void drpdnlstIndexCategory_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Same placeholder removal as in the top list.
			if (this.drpdnlstIndexCategory.Items[0].Value == "0")
			{
				this.drpdnlstIndexCategory.Items.RemoveAt(0);
			}

			// 바인딩된 Index카테고리 값을 다음번 새로운 제품 등록에 사용하기 위해 ViewState에 저장
			ViewState["IndexID"] = Convert.ToInt32(this.drpdnlstIndexCategory.SelectedItem.Value);
			
			// Rebinds using the id just stored in ViewState.
			BindDataGrid();

			hyplnkNewWrite.Enabled = true;
			// This is the same URL form as in Page_Load, built from the two current selections.
			hyplnkNewWrite.NavigateUrl = "WriteProduct.aspx?bypass=true&indexId=" + drpdnlstIndexCategory.SelectedItem.Value + "&topId=" + drpdnlstTopCategory.SelectedItem.Value;
		}

		protected string GetImageName(DataRowView drv)
		{
			// Pads the id to five digits by prefixing four zeros and keeping the last five
			// characters. For ID 42 this gives "000042", then "00042", so the name is
			// ProdImgS_00042.jpg.
			string temp = "0000" + drv["ID"].ToString();
			temp = temp.Substring(temp.Length - 5);
			return "ProdImgS_" + temp + ".jpg";
		}

		//====================================================================
		private void datgrdProdList_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			((DataGrid)source).EditItemIndex = e.Item.ItemIndex;
			// EditItemIndex is the row's index within the current page. Rebinding is needed for
			// the grid to render that row with its edit template, and the rebind raises
			// ItemDataBound, which fills the row.
			BindDataGrid();
		}

		private void datgrdProdList_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// 제품 번호를 얻어오기 위해 hidden 제품번호라벨을 얻어온다.
			Label lblProdID = (Label)e.Item.Cells[0].FindControl("lblProdID");
			// The id comes from the hidden label that ItemDataBound filled when the row entered
			// edit mode.
			int prodId = Convert.ToInt32(lblProdID.Text);

			// 각각 필드의 값을 가져오기 위해 컨트롤을 얻어온다.
			TextBox txtName = (TextBox)e.Item.Cells[0].FindControl("txtName");
			TextBox txtPrice = (TextBox)e.Item.Cells[0].FindControl("txtPrice");
			TextBox txtDCPercent = (TextBox)e.Item.Cells[0].FindControl("txtDCPercent");
			TextBox txtDescription = (TextBox)e.Item.Cells[0].FindControl("txtDescription");
			// All edit controls are looked up in the first cell, so the edit template must keep
			// them there.
			CheckBox chkbAbs = (CheckBox)e.Item.Cells[0].FindControl("chkboxAbsence");

			TextBox txtWeight = (TextBox)e.Item.Cells[0].FindControl("txtWeight");
			TextBox txtStone = (TextBox)e.Item.Cells[0].FindControl("txtStone");

				DropDownList drpdlstBrand = (DropDownList)e.Item.Cells[0].FindControl("drpdnlstBrand");
			
			// 업로드될 이미지의 훼손을 방지하기 위해 컨트롤 자체를 읽어온다.
			HtmlInputFile fiS = (HtmlInputFile)e.Item.Cells[0].FindControl("fileImageS");
			// The file inputs are passed as they are. Their file contents arrive only because
			// ItemDataBound switched the form to multipart/form-data.
			HtmlInputFile fiM = (HtmlInputFile)e.Item.Cells[0].FindControl("fileImageM");
			HtmlInputFile fiL = (HtmlInputFile)e.Item.Cells[0].FindControl("fileImageL");
			
			int tmpPrice;
			int tmpDCPercent;
			try
			{
				// A parse failure in either price or discount ends in the same message, and no
				// update is made.
				tmpPrice = Convert.ToInt32(txtPrice.Text);
				tmpDCPercent = Convert.ToInt32(txtDCPercent.Text);
			}
			catch
			{
				CommonMethods.PrintMsgBack("입력하신 가격정보가 올바르지 안습니다.");
				return;
			}
			// 할인율은 100보다 클수 없다.
			if (tmpDCPercent > 100)
			{
				// Discounts up to 100 pass: 100 is accepted, 101 is rejected.
				CommonMethods.PrintMsgBack("입력하신 가격정보가 올바르지 안습니다.");
				return;
			}

			ShopDB db = new ShopDB();
			// The brand comes from the edit row's own brand list, which ItemDataBound filled.
			int result = db.UpdateProduct(prodId, txtName.Text, txtDescription.Text, tmpPrice, tmpDCPercent, chkbAbs.Checked, fiS.PostedFile, fiM.PostedFile, fiL.PostedFile, Convert.ToInt32(drpdlstBrand.SelectedItem.Value), Convert.ToInt32(txtWeight.Text), txtStone.Text);

			// Results -2 and -1 keep the row in edit mode and show a message; any other result is
			// taken as success.
			switch(result)
			{
				case -2:
					CommonMethods.PrintMsgBack("JPEG 파일만 업로드할 수 있습니다.");
					break;
				case -1:
					CommonMethods.PrintMsgBack("서버 에러!");
					break;
				default:
					((DataGrid)source).EditItemIndex = -1;
					// Leaving edit mode before rebinding makes the row render read-only with the
					// saved values.
					BindDataGrid();
					break;
			}
		}

		private void datgrdProdList_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			((DataGrid)source).EditItemIndex = -1;
			// Discards the edits by rebinding with no row in edit mode; nothing is written.
			BindDataGrid();
		}

		private void datgrdProdList_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// Reads the product id from the grid's DataKeys at this row's index and unboxes it as
			// an int.
			int prodId = (int)datgrdProdList.DataKeys[e.Item.ItemIndex];
	
			ShopDB db = new ShopDB();
			db.DeleteIProd(prodId);
			((DataGrid)source).EditItemIndex = -1;
			// Edit mode is cleared so that no row index is left in edit after the rows shift
			// because of the deletion.
			BindDataGrid();

		}

		private void datgrdProdList_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			// Only the row in edit mode is filled here; plain rows render straight from the grid's
			// data source.
			if (e.Item.ItemType == ListItemType.EditItem)
			{
				// Switches the whole page form to multipart so that the three file inputs of the
				// edit row can upload their files on Update.
				CommonMethods.GetForm(this).Enctype = "multipart/form-data";

				int id = (int)((DataRowView)e.Item.DataItem)["ID"];
			
				// 제품번호 라벨 세팅
				Label lblProdID = (Label)e.Item.Cells[0].FindControl("lblProdID");
				lblProdID.Text = id.ToString();


				ShopDB db = new ShopDB();
				// The edit fields are filled from a fresh read of this product, not from the
				// grid's source row; only the first record read is used.
				SqlDataReader sdr = db.GetProduct(id);
				sdr.Read();

				TextBox txtName = (TextBox)e.Item.Cells[0].FindControl("txtName");
				txtName.Text = sdr["Name"].ToString();

				TextBox txtPrice = (TextBox)e.Item.Cells[0].FindControl("txtPrice");
				txtPrice.Text = sdr["Price"].ToString();

				TextBox txtDCPercent = (TextBox)e.Item.Cells[0].FindControl("txtDCPercent");
				txtDCPercent.Text = sdr["DiscountPercent"].ToString();

				CheckBox chkboxAbsence = (CheckBox)e.Item.Cells[0].FindControl("chkboxAbsence");
				// The Absence value from the database is converted to a bool for the check box.
				chkboxAbsence.Checked = Convert.ToBoolean(sdr["Absence"]);
		
				TextBox txtDescription = (TextBox)e.Item.Cells[0].FindControl("txtDescription");
				txtDescription.Text = sdr["Description"].ToString();

				TextBox txtWeight = (TextBox)e.Item.Cells[0].FindControl("txtWeight");
				txtWeight.Text = sdr["Weight"].ToString();

				TextBox txtStone = (TextBox)e.Item.Cells[0].FindControl("txtStone");
				txtStone.Text = sdr["Stone"].ToString();
				
				DropDownList drpdlstBrand = (DropDownList)e.Item.Cells[0].FindControl("drpdnlstBrand");
				drpdlstBrand.DataSource = db.GetBrandList();
				drpdlstBrand.DataTextField = "Name";
				drpdlstBrand.DataValueField = "ID";
				drpdlstBrand.DataBind();
				// The brand is matched as text against the list values, so BrandID and the list's
				// ID column are compared in their string form.
				string brandId = sdr["BrandID"].ToString();
				foreach(ListItem li in drpdlstBrand.Items)
					if (li.Value == brandId)
					{
						li.Selected = true;
						break;
					}
			}
		}

		private void datgrdProdList_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			// The new page index must be set before rebinding; the full list is reloaded and the
			// grid shows that page.
			this.datgrdProdList.CurrentPageIndex = e.NewPageIndex;
			BindDataGrid();
		}
	}
}
