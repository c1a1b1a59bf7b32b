/*
 * Edits the settings of a lecture board linked to a portal module. On first load it reads the
 * module's TableID setting. When that setting exists, it fills the form from
 * BoardLactureDB.GetBoardInfo and builds a role checklist from the portal's roles, ticking those
 * named in the board's role string. It stores the table id in ViewState, or -1 when no table is
 * set. The update click builds a BoardLactureInfo from the form and saves it with UpdateBBSInfo.
 * It then links a newly created board to the module, removes a cache entry and returns to the
 * referring page.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.NewStudy.Lacture
{
	/// <summary>
	/// Summary description for LactureListEdit.
	/// </summary>
	public class LactureListEdit : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.TextBox txtSubject;
		protected System.Web.UI.WebControls.TextBox txtDBTable;
		protected System.Web.UI.WebControls.LinkButton lnkbtnUpdate;
		protected System.Web.UI.WebControls.HyperLink hyplnkCancel;
		protected System.Web.UI.WebControls.TextBox txtImagePath;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstType;
		protected System.Web.UI.WebControls.TextBox txtHtml;
		protected System.Web.UI.WebControls.CheckBoxList chkboxlstRoles;
		protected System.Web.UI.WebControls.TextBox txtListPage;
		protected System.Web.UI.WebControls.TextBox txtContetPage;
		protected System.Web.UI.WebControls.TextBox txtWritePage;
		protected System.Web.UI.WebControls.TextBox txtReplyPage;
		protected System.Web.UI.WebControls.TextBox txtEditPage;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstSubjectDiepMethod;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 여기에 사용자 코드를 배치하여 페이지를 초기화합니다.
			if (!IsPostBack){
				// Both the cancel link and the redirect after saving go back to this referrer;
				// with no referrer, the link keeps its markup value.
				if (Page.Request.UrlReferrer != null)
					this.hyplnkCancel.NavigateUrl = Page.Request.UrlReferrer.ToString() ;
				int moduleID = Convert.ToInt32(Request.Params["moduleId"]);

				Hashtable moduleSettings = PortalSettings.GetModuleSettings(moduleID);

				int tableID;
				if (moduleSettings["TableID"] != null){
					tableID = Convert.ToInt32(moduleSettings["TableID"]);
					BoardLactureDB boardDB = new BoardLactureDB();
					BoardLactureInfo boardInfo = boardDB.GetBoardInfo(tableID);
					txtDBTable.Text = boardInfo.BBSTable;
					txtSubject.Text = boardInfo.BBSSubject;
					txtHtml.Text = boardInfo.BBSHtml;
					txtImagePath.Text = boardInfo.BBSImage;
					// The stored display type and board type are used directly as radio-list
					// positions, so the list order must match the stored values.
					rdobtnlstSubjectDiepMethod.SelectedIndex = (int)boardInfo.BBSDisplayType;
					rdobtnlstType.SelectedIndex = (int)boardInfo.BBSType;
					txtListPage.Text = boardInfo.BBSPageNameList;
					txtContetPage.Text = boardInfo.BBSPageNameContent;
					txtWritePage.Text=boardInfo.BBSPageNameWrite;
					txtEditPage.Text = boardInfo.BBSPageNameEdit;
					txtReplyPage.Text = boardInfo.BBSPageNameReply;

					PortalSettings portalSettings = (PortalSettings) Context.Items["PortalSettings"];
					AdminDB adminDB = new AdminDB();
					SqlDataReader sqlDataReaderRoles =adminDB.GetPortalRoles(portalSettings.PortalId);
					this.chkboxlstRoles.Items.Clear();
					string dbVal = boardInfo.BBSRoles;
					// Roles are stored as names ending in semicolons, such as "Admins;Editors;". A
					// role is ticked when its name appears in the split list; the trailing empty
					// entry matches no role.
					string[] arrCheckBoxVal= dbVal.Split(new Char[]{';'});
					while(sqlDataReaderRoles.Read()){
						ListItem ck = new ListItem();
						ck.Text = (string)sqlDataReaderRoles["RoleName"];
						ck.Value = sqlDataReaderRoles["RoleID"].ToString();
						if(Array.IndexOf(arrCheckBoxVal,ck.Text) >-1 )
							ck.Selected = true;
						chkboxlstRoles.Items.Add(ck);
					}
					sqlDataReaderRoles.Close();
				}
				else 
					tableID = -1;
				// -1 marks a module with no board yet; the click handler uses that value to attach
				// the newly created board.
				this.ViewState["tableId"] = tableID;
			}
		}

		#region Web Form 디자이너에서 생성한 코드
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
			this.lnkbtnUpdate.Click += new System.EventHandler(this.LinkButton1_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void LinkButton1_Click(object sender, System.EventArgs e)
		{
			int tableId = Convert.ToInt32(this.ViewState["tableId"]);
			BoardLactureInfo bInfo = new BoardLactureInfo();
			bInfo.BBSID = tableId;
			bInfo.BBSTable = this.txtDBTable.Text;
			bInfo.BBSSubject = this.txtSubject.Text;
			bInfo.BBSHtml = this.txtHtml.Text;
			bInfo.BBSImage = this.txtImagePath.Text;
			// The radio-list positions are saved as bytes, the same values the load step turns
			// back into selections.
			bInfo.BBSDisplayType = Convert.ToByte(rdobtnlstSubjectDiepMethod.SelectedIndex);
			bInfo.BBSType = Convert.ToByte(rdobtnlstType.SelectedIndex);

			// Fields that this form does not edit are saved as empty strings.
			bInfo.BBSImageHeadName = "";
			bInfo.BBSCssClassHead = "";
			bInfo.BBSMessage = "";
			bInfo.BBSMsgContent = "";
			bInfo.BBSPageNameList = txtListPage.Text;
			bInfo.BBSPageNameContent=txtContetPage.Text;
			bInfo.BBSPageNameWrite = txtWritePage.Text;
			bInfo.BBSPageNameEdit = txtEditPage.Text;
			bInfo.BBSPageNameReply = txtReplyPage.Text;
			string roles="";
			// Builds the semicolon-ended name list that the load step splits; two ticked roles
			// give "Admins;Editors;", and no ticked role gives an empty string.
			foreach(ListItem item in this.chkboxlstRoles.Items)
				if(item.Selected==true)
					roles += item.Text + ";";
			bInfo.BBSRoles = roles;
			
			BoardLactureDB bDB = new BoardLactureDB();
			int lastInsertID = bDB.UpdateBBSInfo(bInfo);
			// Only for a new board is the returned id written into the module's TableID setting,
			// so the next load edits that board.
			if(tableId==-1){
				int moduleId = Convert.ToInt32(Request.Params["moduleId"]);
				AdminDB adminDB = new AdminDB();
				adminDB.UpdateModuleSetting(moduleId,"TableID",lastInsertID.ToString());
			}
			// The removed cache key is built from the id that UpdateBBSInfo returned.
			Page.Cache.Remove("__ObjBoardLactureTableInfo"+ lastInsertID );
			Page.Response.Redirect(this.hyplnkCancel.NavigateUrl);
		}
	}
}
