/*
 * Drives the avatar editing page. Two DataLists show items from categories 3 and 4, and the IDs of
 * category 1 items become a client array of defaults. A startup script recreates, as client
 * objects, each position with its dependent accessories and actions, and each item with its layer
 * images. The script then picks the signed-in user's saved items, or calls DefaultItems when none
 * are found. Client script keeps the selection in a hidden field, and Save replaces the user's
 * stored items with the semicolon-separated IDs found there before redirecting to the My Page main
 * link.
 */
namespace PelvoRa.MyPage {
	using System;
	using System.ComponentModel;
	using System.Data.SqlClient;
	using System.Text;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	using MyWebLibs.Utilities;
	using PelvoRa.Components;

	/// <summary>
	/// UserAvatarManage에 대한 요약 설명입니다.
	/// </summary>
	public abstract class UserAvatarManage : PortalModuleControlEx {
		protected DataList datlstSaleAvatar1;
		protected DataList datlstSaleAvatar2;
		protected LinkButton lnkbtnSave;

		protected HtmlInputHidden hiddenSelectedItems;


		private void Page_Load(object sender, System.EventArgs e) {
			AvatarDB avatarDB = new AvatarDB();
			SqlDataReader items;

			// Each reader is closed right after binding, before the variable is reused for the
			// next query.
			items = avatarDB.GetItemsWhereCategory(3);
			datlstSaleAvatar1.DataSource = items;
			datlstSaleAvatar1.DataBind();
			items.Close();

			

			items = avatarDB.GetItemsWhereCategory(4);
			datlstSaleAvatar2.DataSource = items;
			datlstSaleAvatar2.DataBind();
			items.Close();

			items = avatarDB.GetItemsWhereCategory(1); // default
			while(items.Read()) {
				// Each call adds one element, so aDefaultItemsID lists every category 1 item ID
				// returned.
				Page.RegisterArrayDeclaration("aDefaultItemsID", items["ID"].ToString());
			}
			items.Close();

			CommonMethods.RegisterOnloadFunction(Page, "SetupSlidLayer()");


			StringBuilder script = new StringBuilder();

			script.Append("\n<script language='JavaScript'>\n");
			script.Append("<!--\n");
			script.Append("\tlayerName='slidLayer';\n\n");
			script.Append("\tvar objPosition;\n");
			script.Append("\tvar objItem;\n\n");

			SqlDataReader positions = avatarDB.GetPositions();
			while(positions.Read()) {  // 레이어(layer)

				int positionId = (int)positions["PositionID"];
				// 원 AvatarPosition 생성.
				script.Append("\tobjPosition = new Position(");
				// For example, position 2, description Hat and a true flag produce new
				// Position(2,'Hat',true); the flag is lowercased to form a JavaScript boolean
				// literal.
				script.Append(positionId.ToString() + ",'"+ positions["Description"].ToString() + "',"+
					((bool)positions["ExclusiveCircumference"]).ToString().ToLower() );
				script.Append(");\n");

				// 액세서리가 주인(의존원소)인 액세서리 배열(의존원소의 위치값)에 지정(Storing)
				script.Append("\tobjPosition.aDependedPosition = new Array();\n");
				// Each dependent AccessoryID is appended at the current end of the position's
				// aDependedPosition array.
				SqlDataReader dependPositions = avatarDB.GetDependPositions(positionId);{
				while(dependPositions.Read())
						script.Append("\tobjPosition.aDependedPosition[objPosition.aDependedPosition.length] = "
								+ dependPositions["AccessoryID"].ToString() + ";\n");
				}dependPositions.Close();

				// 원 AvatarPosition 액션 리스트 생성.
				SqlDataReader actions = avatarDB.GetPositionAction(positionId);
				// AddAction receives the time and the action as quoted strings,
				// TargetCircumference as a lowercased literal and TargetPositionID as a bare
				// number.
				while(actions.Read())
					script.Append("\tobjPosition.AddAction('"
						+ actions["OccurrenceTime"].ToString() + "','"
						+ actions["Action"].ToString() + "',"
						+ actions["TargetCircumference"].ToString().ToLower() + ","
						+ actions["TargetPositionID"].ToString() + ");\n");
				actions.Close();

				// 주액세서리 배열(layermap) 추가.
				script.Append("\tpositionInfo.aPosition[positionInfo.aPosition.length] = objPosition;\n");
			}
			positions.Close();

			script.Append("\n\n");

			//모든 액세서리에 대한 정보...
			SqlDataReader exhibitionItems = avatarDB.GetItems(string.Empty);
			
			// Writes one AvatarItem per returned row, built from its ID, position and cost,
			// followed by one AddImagesInfo call per image row.
			while(exhibitionItems.Read()) {
				int itemId = (int)exhibitionItems["ID"];
				// 전시회 액세서리 생성.
			script.Append("\tobjItem = new AvatarItem(");
				script.Append(itemId.ToString() + ",");
				script.Append(exhibitionItems["PositionID"].ToString() + ",");
				script.Append(exhibitionItems["Cost"].ToString() + ");\n");
				// 전시회 액세서리의 레이어별 이미지 배열 초기화.

				SqlDataReader itemImages = avatarDB.GetItemImages(itemId);
			
			// 액세서리의 이미지를 등록
				while(itemImages.Read())
					script.Append("\tobjItem.AddImagesInfo("
						+ itemImages["LayerNum"].ToString() +",'"
						+ itemImages["ImageName"].ToString() +"');\n");
				itemImages.Close();
				// FindEmptyPos is a client function that supplies the array slot for the item.
				script.Append("\taExhibitionItems[FindEmptyPos(aExhibitionItems)] = objItem;\n");

			}
			exhibitionItems.Close();
		
			script.Append("\t\n");
			// The hidden field's ClientID lets client script record the selection in the field
			// that lnkbtnSave_Click later reads.
			script.Append("\tobjServerData = document.getElementById('"+hiddenSelectedItems.ClientID+"');\n");

			// Stays true for anonymous visitors and for users with no saved items, so both cases
			// end in DefaultItems().
			bool isDefault = true;

			if(Request.IsAuthenticated) {
				script.Append("\t\n");

				string userId = this.Page.User.Identity.Name;
				SqlDataReader userItems = avatarDB.GetUserItems(userId);
				while(userItems.Read()) {
					isDefault = false;
					script.Append("\tPickItem(" + userItems["ItemID"].ToString() + ");\n");
				}
				userItems.Close();
				 
			}

			if(isDefault) {
				script.Append("\t\n");
				script.Append("\tDefaultItems();\n");
			}
			script.Append("// -->\n");
			script.Append("</script>\n");

			Page.RegisterStartupScript("AvatarDataScript", script.ToString());

		}
		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e) {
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
		private void InitializeComponent() {
			this.lnkbtnSave.Click += new System.EventHandler(this.lnkbtnSave_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void lnkbtnSave_Click(object sender, System.EventArgs e) {
			if(Request.IsAuthenticated)
			{
				// A value of 5;9;12 yields three IDs, while an empty value yields a single empty
				// string that is still passed to InsertUserItem.
				string[] aSelectedItems = hiddenSelectedItems.Value.Split(';');

				AvatarDB avatarDB = new AvatarDB();
				// Existing items are deleted first, so the stored set equals the posted selection.
				avatarDB.DeleteUserItems(Page.User.Identity.Name);
				foreach(string itemID in aSelectedItems)
					avatarDB.InsertUserItem(Page.User.Identity.Name, itemID);
			}
		
			// The redirect also runs for anonymous visitors, who save nothing.
			Response.Redirect(GetLink("마이페이지메인"));
		}
	}
}
