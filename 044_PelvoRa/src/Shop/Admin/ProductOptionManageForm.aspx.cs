/*
 * Admin page for the definitions of one product option type. Choosing a type in the dropdown
 * stores its id in ViewState["optionId"]. BindData, the add button and the up/down buttons all
 * read that id, so they depend on a type having been chosen. Selecting a grid row puts it into
 * edit mode, where update saves the text and cancel leaves edit mode. Delete works only while a
 * row is selected. Up and down rewrite the order numbers of every definition of the type, then
 * rebind.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Shop.Admin
{
	/// <summary>
	/// 옵션에 대한 정의를 보여준다.
	/// </summary>
	public class ProductOptManage : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DropDownList drpdnlstSelectOption;
		protected System.Web.UI.WebControls.DataGrid datgrdOptionDef;
		protected System.Web.UI.WebControls.TextBox txtText;
		protected System.Web.UI.WebControls.Button btnUp;
		protected System.Web.UI.WebControls.Button btnDown;
		protected System.Web.UI.WebControls.Button btnAddOption;

		/// <summary>
		/// Taken from the optId parameter, with -1 as the default. It is used only to preselect the
		/// dropdown on first load.
		/// </summary>
		private int _optionTypeId;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 파라메터로 전송된 옵션을 가져온다.
			_optionTypeId = CommonMethods.RequestInt (Request.Params["optId"], -1);
			
			// 처음 로드시 옵션유형을 가져온다.
			if (!IsPostBack)
			{
				ShopDB sdb = new ShopDB ();
				drpdnlstSelectOption.DataSource = sdb.GetProductOptionList ();
				drpdnlstSelectOption.DataTextField = "Subject";
				drpdnlstSelectOption.DataValueField = "ID";
				drpdnlstSelectOption.DataBind ();
				// The placeholder with value "0" sits at index 0 until the first real selection
				// removes it.
				drpdnlstSelectOption.Items.Insert (0, new ListItem ("--- 선택하세요 ---" , "0"));
			}

			// Only marks the matching item as selected. The grid is not bound and
			// ViewState["optionId"] is not set here.
			if (!IsPostBack && _optionTypeId != -1)
			{
				foreach (ListItem li in drpdnlstSelectOption.Items)
				{
					if (Convert.ToInt32 (li.Value) == _optionTypeId)
					{
						li.Selected = true;
						break;
					}
				}
			}
		}

		/// <summary>
		/// Needs ViewState["optionId"]. The grid rows follow the reader's order, and the up/down
		/// handlers rely on that order because they index their own copy of the list by the grid's
		/// SelectedIndex.
		/// </summary>
		private void BindData ()
		{
			int optionTypeId = (int) ViewState["optionId"];

			DataTable dt = new DataTable ();

			dt.Columns.Add (new DataColumn ("ID", typeof (int)));
			dt.Columns.Add (new DataColumn ("Text", typeof (string)));
			dt.Columns.Add (new DataColumn ("Value", typeof (string)));


			DataRow dr;
			ShopDB sdb = new ShopDB ();
			SqlDataReader dbr = sdb.GetProductOptionDefList (optionTypeId);

			while (dbr.Read ())
			{
				dr = dt.NewRow ();

				dr[0] = dbr["ID"];
				dr[1] = dbr["Text"];
				dr[2] = dbr["Value"];

				dt.Rows.Add (dr);
			}

			dbr.Close ();

			DataView dv = new DataView (dt);
			datgrdOptionDef.DataSource = dv;
			datgrdOptionDef.DataBind ();
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에서 필요합니다.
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
			this.drpdnlstSelectOption.SelectedIndexChanged += new System.EventHandler(this.drpdnlstSelectOption_SelectedIndexChanged);
			this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
			this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
			this.datgrdOptionDef.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdOptionDef_CancelCommand);
			this.datgrdOptionDef.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdOptionDef_UpdateCommand);
			this.datgrdOptionDef.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.datgrdOptionDef_DeleteCommand);
			this.datgrdOptionDef.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.datgrdOptionDef_ItemDataBound);
			this.datgrdOptionDef.SelectedIndexChanged += new System.EventHandler(this.datgrdOptionDef_SelectedIndexChanged);
			this.btnAddOption.Click += new System.EventHandler(this.btnAddoption_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		/// <summary>
		/// The first real choice removes the placeholder and enables the buttons. After that,
		/// Items[0] is a real type, so this block is skipped.
		/// </summary>
		private void drpdnlstSelectOption_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// 기본값 선택시 콤보 항목을 지운다.
			if (drpdnlstSelectOption.Items[0].Value == "0")
			{
				drpdnlstSelectOption.Items.RemoveAt (0);

				btnAddOption.Enabled = true;
				btnDown.Enabled = true;
				btnUp.Enabled = true;
			}

			int selectOption = Convert.ToInt32 (drpdnlstSelectOption.SelectedItem.Value);

			// Kept in ViewState so later postbacks know which option type they work on.
			ViewState["optionId"] = selectOption;

			BindData ();
		}

		/// <summary>
		/// The selected row becomes the edit row, and a rebind is needed to render its edit
		/// template.
		/// </summary>
		private void datgrdOptionDef_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			((System.Web.UI.WebControls.DataGrid) sender).EditItemIndex = ((System.Web.UI.WebControls.DataGrid) sender).SelectedIndex;

			BindData ();
		}

		/// <summary>
		/// 새로운 항목을 추가한다.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnAddoption_Click (object sender, System.EventArgs e)
		{
			// Adds a definition with the typed text to the stored option type, rebinds the grid,
			// then clears the box.
			string text = txtText.Text;

			int optionTypeId = (int) ViewState ["optionId"];

			ShopDB sdb = new ShopDB ();
			sdb.AddProductOptDef (optionTypeId, text);

			BindData ();
			
			txtText.Text = "";
		}

		/// <summary>
		/// 라인 항목들의 데이터를 채운다.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void datgrdOptionDef_ItemDataBound (object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			// Only the edit row has the text boxes, and they are prefilled with that row's Text
			// and Value.
			if (e.Item.ItemType == ListItemType.EditItem)
			{
				DataRowView drv = (DataRowView) e.Item.DataItem;
			
				TextBox txtSelText = (TextBox) e.Item.Cells[1].FindControl ("txtSelText");
				txtSelText.Text = drv["Text"].ToString ();

				TextBox txtSelValue = (TextBox) e.Item.Cells[1].FindControl ("txtSelValue");
				txtSelValue.Text = drv["Value"].ToString ();
			}
		}

		private void datgrdOptionDef_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// The id is read from the text of the row's first cell. After saving, edit mode and
			// selection are cleared and the grid is rebound.
			int id = Convert.ToInt32 (e.Item.Cells[0].Text);

			TextBox txtSelText = (TextBox) e.Item.Cells[1].FindControl ("txtSelText");
			TextBox txtSelValue = (TextBox) e.Item.Cells[1].FindControl ("txtSelValue");

			ShopDB sdb = new ShopDB ();
			sdb.UpdateProductOptDef (id, txtSelText.Text);

			((System.Web.UI.WebControls.DataGrid)source).EditItemIndex = -1;
			((System.Web.UI.WebControls.DataGrid)source).SelectedIndex = -1;

			BindData ();
		}

		private void datgrdOptionDef_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			((System.Web.UI.WebControls.DataGrid)source).EditItemIndex = -1;
			((System.Web.UI.WebControls.DataGrid)source).SelectedIndex = -1;

			BindData ();
		}

		private void datgrdOptionDef_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e)
		{
			// Runs only while a row is selected. The id is read from the row that raised the
			// command.
			if (((System.Web.UI.WebControls.DataGrid)source).SelectedIndex != -1)
			{
				int id = Convert.ToInt32 (e.Item.Cells[0].Text);

				ShopDB sdb = new ShopDB ();
				sdb.DeleteProductOptDef (id);

				((System.Web.UI.WebControls.DataGrid)source).EditItemIndex = -1;
				((System.Web.UI.WebControls.DataGrid)source).SelectedIndex = -1;

				BindData ();
			}
		}

		/// <summary>
		/// Ranks the rows 1, 3, 5 and so on, subtracts 3 from the selected row, sorts, and saves
		/// the new order as 1..n. With ranks 1, 3, 5 and index 2 selected, the selected row drops
		/// to 2, so the order becomes first, selected, second. This swaps the selected row with the
		/// one above it.
		/// </summary>
		private void btnUp_Click(object sender, System.EventArgs e)
		{
			if (datgrdOptionDef.SelectedIndex > 0)
			{
				int optionTypeId = (int) ViewState["optionId"];

				DataTable dt = new DataTable ();

				dt.Columns.Add (new DataColumn ("ID", typeof (int)));
				dt.Columns.Add (new DataColumn ("Inc3Order", typeof (int)));


				DataRow dr;
				ShopDB sdb = new ShopDB ();
				SqlDataReader dbr = sdb.GetProductOptionDefList (optionTypeId);

				int i = 1;

				while (dbr.Read ())
				{
					dr = dt.NewRow ();

					dr[0] = dbr["ID"];
					dr[1] = i;
					i += 2;

					dt.Rows.Add (dr);
				}

				dbr.Close ();

				DataView dv = new DataView (dt);

				dv[datgrdOptionDef.SelectedIndex]["Inc3Order"] = (int) dv[datgrdOptionDef.SelectedIndex]["Inc3Order"] - 3;
				dv.Sort = "Inc3Order";

				int j = 1;

				foreach (DataRowView _drv in dv)
				{
					sdb.UpdateProductOptDefOrder ((int) _drv["ID"], j++);
				}

				// The moved row stays selected and in edit mode at its new position.
				datgrdOptionDef.SelectedIndex--;
				datgrdOptionDef.EditItemIndex = datgrdOptionDef.SelectedIndex;

				BindData ();
			}
		}

		private void btnDown_Click(object sender, System.EventArgs e)
		{
			// Needs a selected row that is not the last. Adding 3 moves it past its next
			// neighbour: with ranks 1, 3, 5 and index 0 selected, 4 sorts between 3 and 5, so the
			// order becomes second, selected, third.
			if (datgrdOptionDef.SelectedIndex != -1 && datgrdOptionDef.SelectedIndex < datgrdOptionDef.Items.Count -1)
			{
				int optionTypeId = (int) ViewState["optionId"];

				DataTable dt = new DataTable ();

				dt.Columns.Add (new DataColumn ("ID", typeof (int)));
				dt.Columns.Add (new DataColumn ("Inc3Order", typeof (int)));


				DataRow dr;
				ShopDB sdb = new ShopDB ();
				SqlDataReader dbr = sdb.GetProductOptionDefList (optionTypeId);

				int i = 1;

				while (dbr.Read ())
				{
					dr = dt.NewRow ();

					dr[0] = dbr["ID"];
					dr[1] = i;
					i += 2;

					dt.Rows.Add (dr);
				}

				dbr.Close ();

				DataView dv = new DataView (dt);

				dv[datgrdOptionDef.SelectedIndex]["Inc3Order"] = (int) dv[datgrdOptionDef.SelectedIndex]["Inc3Order"] + 3 ;
				dv.Sort = "Inc3Order";

				int j = 1;

				foreach (DataRowView _drv in dv)
				{
					// Each definition of the type gets a consecutive order number starting at 1,
					// in the sorted order.
					sdb.UpdateProductOptDefOrder ((int) _drv["ID"], j++);
				}

				datgrdOptionDef.SelectedIndex++;
				datgrdOptionDef.EditItemIndex = datgrdOptionDef.SelectedIndex;

				BindData ();
			}
		}
	}
}
