/*
 * Shows the signed-in user's mail-receipt list in a paged grid and deletes the entries whose
 * checkbox is ticked. Each load registers a startup script that looks up the select-all checkbox
 * element once. As data rows bind, each row checkbox gets an onclick that calls a client function
 * and is added to a client-side array declaration. Deleting walks the items on the current page,
 * removes each checked one by the ID in its first cell, returns to the first page and rebinds.
 */
using System;
using System.Collections;
using System.Data;
using System.Security.Principal;
using PelvoRa.Components;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;

namespace PelvoRa.WebMail
{
	/// <summary>
	///		ReceptionCheck에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ReceptionCheck : PelvoRa.PortalModuleControl
	{
		protected System.Web.UI.WebControls.Button btnDelete;
		protected System.Web.UI.WebControls.DataGrid datgrdReceptionCheck;
		/// <summary>
		/// Counts the row checkboxes added to the client array during this request. Registration
		/// stops once it reaches the data source's row count, and nothing resets it between binds
		/// in the same request.
		/// </summary>
		private int registerArrayCount			= 0;
		private void Page_Load(object sender, System.EventArgs e)
		{
			if(!Page.IsPostBack)
				BindData();
			// The key check means the script is emitted once per page, even if this control runs
			// more than once.
			if(!Page.IsStartupScriptRegistered("_receptionSetChkboxAllSelectObj"))
			{
				string script =
				@"
<script language=javascript>
<!--
	checkAllBox = document.getElementById('chkboxAllReceptionSelect');
//-->
</script>
				";
				Page.RegisterStartupScript("_receptionSetChkboxAllSelectObj",script);
			}
		}

		private void BindData()
		{
			WebmailDB webmailDB				= new WebmailDB();
			DataSet set						= webmailDB.GetReceptionCheckList(Context.User.Identity.Name);
			datgrdReceptionCheck.DataSource	= set.Tables[0].DefaultView;
			datgrdReceptionCheck.DataBind();
		}

		#region 웹 폼 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET 웹 폼 디자이너에 필요합니다.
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
			this.datgrdReceptionCheck.PageIndexChanged += new System.Web.UI.WebControls.DataGridPageChangedEventHandler(this.datgrdReceptionCheck_PageIndexChanged);
			this.datgrdReceptionCheck.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.datgrdReceptionCheck_ItemDataBound);
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			WebmailDB webmailDB = new WebmailDB();

			foreach(DataGridItem item in datgrdReceptionCheck.Items)
			{
				if(((CheckBox)item.Cells[1].FindControl("chkboxCheck")).Checked)
				{
					webmailDB.DeleteReception(Convert.ToInt32(item.Cells[0].Text));
				}
			}
			// Deletions can leave fewer pages than before, so the grid goes back to page 0 rather
			// than keeping an index that may no longer exist.
			datgrdReceptionCheck.CurrentPageIndex = 0;
			BindData();
		}

		private void datgrdReceptionCheck_PageIndexChanged(object source, System.Web.UI.WebControls.DataGridPageChangedEventArgs e)
		{
			((DataGrid)source).CurrentPageIndex = e.NewPageIndex;
			BindData();
		}

		private void datgrdReceptionCheck_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			// Only data rows carry the checkbox; header, footer and pager items are skipped.
			if(e.Item.ItemType==ListItemType.AlternatingItem || e.Item.ItemType==ListItemType.Item)
				if(((ICollection)((DataGrid)sender).DataSource).Count > registerArrayCount)
				{
					CheckBox chkbox							= (CheckBox)e.Item.Cells[1].FindControl("chkboxCheck");
					chkbox.Attributes["onclick"]				= "__webmailReceptionSetCheckAllBox()";
					// `ClientID` is the id the checkbox renders with, so the array holds the
					// element objects that the onclick function can walk.
					Page.RegisterArrayDeclaration("__WebmailReceptionCheckBoxArr","document.getElementById(\""+chkbox.ClientID+"\")");
					registerArrayCount++;
				}
		}
	}
}
