/*
 * An ASP.NET page that lists avatar items in a DataGrid and lets an administrator edit, update or
 * delete them in place. On first load BindData fetches a DataSet from AvatarDB and binds its
 * AvatarItems view to the grid. The ItemDataBound handler then fills each row's image list from
 * the AvatarItemImages table, and fills the row in edit mode with positions, categories and the
 * item's stored values. Every command and paging handler first changes grid state and then calls
 * BindData, because ItemDataBound reads the avatarDS field and that field is only filled by
 * BindData in the same request.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;
using PelvoRa.Components;
using System.Data.SqlClient;

namespace PelvoRa.Avatar.EditModules
{
	/// <summary>
	/// Administration list of avatar items.
	/// </summary>
	public class AvatarAdminList : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.DataGrid datgrdAvatar;
		protected System.Web.UI.WebControls.HyperLink hyplnkNewItem;

		//Build DataSet for the List of Items in each Category
		private DataSet avatarDS;

		/// <summary>
		/// The grid is bound only on the first request; on postbacks it is rebuilt from view state
		/// unless a handler rebinds it.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			if( !IsPostBack)
				BindData();
		}

		private void BindData()
		{
			// A new DataSet is fetched on every call, so edits and deletes show up at once.
			AvatarDB avatarDB = new AvatarDB();
			avatarDS = avatarDB.GetAllItems();

			// ItemDataBound later casts DataSource back to DataView for the edit row, so this must
			// stay a DataView.
			datgrdAvatar.DataSource = avatarDS.Tables["AvatarItems"].DefaultView;
			datgrdAvatar.DataBind();
		}

		//This method is used for creating Edit Link for each Category
		protected string GetEditLink(DataListItem Container)
		{
			// The method climbs two levels from the DataList item to the grid cell that holds it,
			// then finds that cell's edit LinkButton. It returns that button's postback URL, so a
			// link inside the image list triggers the same edit command.
			TableCell cell = (TableCell)Container.Parent.Parent;
			LinkButton linkbtn = (LinkButton)cell.FindControl("lnkbtnEdit");
			
			return GetPostBackClientHyperlink(linkbtn, "");
		}
		
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{	
			datgrdAvatar.PageIndexChanged+=new DataGridPageChangedEventHandler(datgrdAvatar_PageIndexChanged);
			datgrdAvatar.CancelCommand+=new DataGridCommandEventHandler(datgrdAvatar_CancelCommand);
			datgrdAvatar.PreRender+=new EventHandler(datgrdAvatar_PreRender);
			datgrdAvatar.EditCommand+=new DataGridCommandEventHandler(datgrdAvatar_EditCommand);
			datgrdAvatar.UpdateCommand+=new DataGridCommandEventHandler(datgrdAvatar_UpdateCommand);
			datgrdAvatar.DeleteCommand+=new DataGridCommandEventHandler(datgrdAvatar_DeleteCommand);
			datgrdAvatar.ItemDataBound+=new DataGridItemEventHandler(datgrdAvatar_ItemDataBound);
			this.Load+=new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void datgrdAvatar_ItemDataBound(object sender, DataGridItemEventArgs e)
		{
			// Header, footer and separator rows match neither branch and are left alone.
			if( (e.Item.ItemType==ListItemType.Item) || (e.Item.ItemType==ListItemType.AlternatingItem))
			{
				//Find Image control and bind image data to it
				DataView Images = avatarDS.Tables["AvatarItemImages"].DefaultView;
				// Cells[0] holds the item's ID text. The filter is set on the shared DefaultView
				// just before this row binds, so each row replaces the previous row's filter.
				Images.RowFilter = "ItemID='" + e.Item.Cells[0].Text + "'";

				DataList dlst = (DataList)e.Item.Cells[1].FindControl("datlstImage");
				dlst.DataSource = Images;
				dlst.DataBind();
			}
            else if (e.Item.ItemType == ListItemType.EditItem)
			{
				// The update handler reads uploaded files, and those only arrive if the form is
				// multipart.
				CommonMethods.GetForm((Page) this).Enctype = "multipart/form-data";

				AvatarDB avatarDB = new AvatarDB();
				
				DropDownList drpPosition = (DropDownList)e.Item.Cells[1].FindControl("drpdnlstPosition");
				// A SqlDataReader can be read only once, so GetPositions is called again for the
				// checkbox list, and each reader is closed after binding.
				SqlDataReader listItems = avatarDB.GetPositions();
				drpPosition.DataSource = listItems;
				drpPosition.DataTextField = "Description";
				drpPosition.DataValueField = "PositionID";
				drpPosition.DataBind();
				listItems.Close();

				CheckBoxList chkboxlstDependPosition = (CheckBoxList)e.Item.Cells[1].FindControl("chkboxlstDependPosition");
				listItems = avatarDB.GetPositions();
				chkboxlstDependPosition.DataSource = listItems;
				chkboxlstDependPosition.DataTextField = "Description";
				chkboxlstDependPosition.DataValueField = "PositionID";
				chkboxlstDependPosition.DataBind();
				listItems.Close();

				DropDownList drpCategory = (DropDownList)e.Item.Cells[1].FindControl("drpdnlstCategory");
				listItems = avatarDB.GetCategory();
				drpCategory.DataSource = listItems;
				drpCategory.DataTextField = "Subject";
				drpCategory.DataValueField = "ID";
				drpCategory.DataBind();
				listItems.Close();

				//Bind Existed Item's data to editable fields
				DataView Items = (DataView)((DataGrid)sender).DataSource;
				DataGrid currentgrid = (DataGrid)sender;
                // Items is the whole unpaged view, while EditItemIndex counts from the top of the
                // current page. For example, page 2 with PageSize 10 and EditItemIndex 3 gives row
                // 23.
                int index = currentgrid.CurrentPageIndex * currentgrid.PageSize + currentgrid.EditItemIndex;

				TextBox txtItemName = (TextBox)e.Item.Cells[1].FindControl("txtItemName");
				txtItemName.Text = Items[index]["ItemName"].ToString();

				TextBox txtCost = (TextBox)e.Item.Cells[1].FindControl("txtCost");
				txtCost.Text =  Items[index]["Cost"].ToString();

				TextBox txtThumbnailImage = (TextBox)e.Item.Cells[1].FindControl("txtThumbnailImage");
				txtThumbnailImage.Text = Items[index]["ThumbnailImage"].ToString();

				//Well, cannot DataBind dropdownlist.SelectedItem works.
				foreach(ListItem catitem in drpCategory.Items)
					if(catitem.Value==Items[index]["CategoryID"].ToString())
						catitem.Selected  = true;

				// If no item value equals the stored ID, the list keeps its default selection.
				foreach(ListItem positem in drpPosition.Items)
					if(positem.Value==Items[index]["PositionID"].ToString())
						positem.Selected  = true;

				RadioButtonList rdobtnlstSex = (RadioButtonList)e.Item.Cells[1].FindControl("rdobtnlstSex");
				// Sex is stored as a byte, so it is unboxed to byte before converting to int.
				// Unboxing it directly to int would throw. The value is used as the radio index.
				rdobtnlstSex.SelectedIndex = (int)(byte)Items[index]["Sex"];

				// Each depended position ticks the checkbox with the same value, and boxes that
				// match nothing stay unticked.
				SqlDataReader dependpositions = avatarDB.GetDependedPositions((int)Items[index]["ID"]);
				while(dependpositions.Read())
				{
					foreach(ListItem dependitem in chkboxlstDependPosition.Items)
						if(dependitem.Value==dependpositions["PositionID"].ToString())
							dependitem.Selected  = true;
				}
				dependpositions.Close();

				RadioButtonList rdobtnlstFrontLayerPos = (RadioButtonList)e.Item.Cells[1].FindControl("rdobtnlstFrontLayerPos");
				RadioButtonList rdobtnlstBackLayerPos = (RadioButtonList)e.Item.Cells[1].FindControl("rdobtnlstBackLayerPos");

				SqlDataReader imagepositions = avatarDB.GetItemImages((int)Items[index]["ID"]);
				int layernum;
				while(imagepositions.Read())
				{
					layernum = (int)imagepositions["LayerNum"];
					// Layer numbers 20 to 29 go to the back list and all others to the front list,
					// with the ones digit as the radio index. For example, 23 selects back index 3
					// and 12 selects front index 2. If several images share a side, the last one
					// read wins.
					if(layernum>=20 && layernum<30)
						rdobtnlstBackLayerPos.SelectedIndex = layernum%10;
					else
						rdobtnlstFrontLayerPos.SelectedIndex = layernum%10;
				}
				imagepositions.Close();
			}
		}
		
		private void datgrdAvatar_PageIndexChanged(object source, DataGridPageChangedEventArgs e)
		{
			((DataGrid)source).CurrentPageIndex = e.NewPageIndex;
			BindData();
		}

		private void datgrdAvatar_PreRender(object sender, EventArgs e)
		{
		}

		private void datgrdAvatar_EditCommand(object source, DataGridCommandEventArgs e)
		{
			((DataGrid)source).EditItemIndex = e.Item.ItemIndex;
			this.BindData();
		}

		private void datgrdAvatar_CancelCommand(object source, DataGridCommandEventArgs e)
		{
			((DataGrid)source).EditItemIndex = -1;
			this.BindData();
		}

		private void datgrdAvatar_UpdateCommand(object source, DataGridCommandEventArgs e)
		{
			// Convert.ToInt32 throws a FormatException if this text, or the cost text, is not
			// numeric.
			int ItemID = Convert.ToInt32(e.Item.Cells[0].Text);
			DropDownList position = (DropDownList)e.Item.Cells[1].FindControl("drpdnlstPosition");
			CheckBoxList dependpos = (CheckBoxList)e.Item.Cells[1].FindControl("chkboxlstDependPosition");
			DropDownList category = (DropDownList)e.Item.Cells[1].FindControl("drpdnlstCategory");
			TextBox txtItemName = (TextBox)e.Item.Cells[1].FindControl("txtItemName");
			TextBox txtCost = (TextBox)e.Item.Cells[1].FindControl("txtCost");
			TextBox txtThumb = (TextBox)e.Item.Cells[1].FindControl("txtThumbnailImage");
			RadioButtonList rdobtnlstSex = (RadioButtonList)e.Item.Cells[1].FindControl("rdobtnlstSex");
			
			RadioButtonList frontlayer = (RadioButtonList)e.Item.Cells[1].FindControl("rdobtnlstFrontLayerPos");
			RadioButtonList backlayer = (RadioButtonList)e.Item.Cells[1].FindControl("rdobtnlstBackLayerPos");

			HtmlInputFile frontThumbnail = (HtmlInputFile)e.Item.Cells[1].FindControl("fileThumbnail");
			HtmlInputFile frontImage = (HtmlInputFile)e.Item.Cells[1].FindControl("fileFrontImage");
			HtmlInputFile backImage = (HtmlInputFile)e.Item.Cells[1].FindControl("fileBackImage");

			CheckBox chkboxFrontUpdate = (CheckBox)e.Item.Cells[1].FindControl("chkboxFrontUpdate");
			CheckBox chkboxBackUpdate = (CheckBox)e.Item.Cells[1].FindControl("chkboxBackUpdate");

			AvatarDB avatarDB = new AvatarDB();
			// The radio SelectedIndex values are passed as the sex code and as the front and back
			// layer positions. The checkboxes decide whether each uploaded image is applied.
			avatarDB.UpdateItem(ItemID,
				txtItemName.Text, 
				Convert.ToInt32(position.SelectedItem.Value),
				dependpos.Items,
				Convert.ToInt32(category.SelectedItem.Value),
				Convert.ToInt32(txtCost.Text),
				rdobtnlstSex.SelectedIndex,
				txtThumb.Text,
				chkboxFrontUpdate.Checked,
				frontImage,
				frontlayer.SelectedIndex,
				chkboxBackUpdate.Checked,
				backImage,
				backlayer.SelectedIndex);

			((DataGrid)source).EditItemIndex = -1;
			this.BindData();
		}

		private void datgrdAvatar_DeleteCommand(object source, DataGridCommandEventArgs e)
		{
			// The item ID is read from the first cell, the same cell that ItemDataBound filters
			// images by.
			int ItemID = Convert.ToInt32(e.Item.Cells[0].Text);

			AvatarDB avatarDB = new AvatarDB();
			avatarDB.DeleteItem(ItemID);
			
			((DataGrid)source).EditItemIndex = -1;
			this.BindData();
		}
	}
}
