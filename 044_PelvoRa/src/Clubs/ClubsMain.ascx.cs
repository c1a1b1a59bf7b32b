/*
 * Renders the clubs main page. On first load it fills two lists: the newest clubs and the clubs
 * with the most members. The search button rebinds a paged grid with clubs that match a subject,
 * an intro text or a sysop id. Page_Load fills the per-request fields (user id, admin flag,
 * sub-main link, ClubsDB) that every later handler reads, so it must run before the data-bound
 * handlers. The three ItemDataBound handlers share one row counter and the same rule for building
 * each club link and join control from login state, admin flag, PublicType and membership result.
 */
namespace PelvoRa.Clubs
{
	using System;
	using System.Data;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using MyWebLibs.ServerControls;

	public abstract class ClubsMain : PortalModuleControlEx
	{
		#region Controls
		protected HyperLink hyplnkEnter;
		protected Label lblID;
		protected DataList datlstNewClubs;
		protected DataList datlstBestClubs;
		protected RadioButtonList rdobtnlstSearchMethod;
		protected TextBox txtSearch;
		protected Button btnSearch;
		protected Label lblSearchCondition;
		protected PagerSkinGrid pgrskngrdClubList;
		protected RequiredFieldValidator RequiredFieldValidator1;
		protected RequiredFieldValidator RequiredFieldValidator2;
		protected RequiredFieldValidator RequiredFieldValidator3;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected PlaceHolder PlaceHolder1;
		protected PlaceHolder Placeholder2;
		#endregion

		#region Constructor & Destructor
		#endregion

		#region Fields
		/// <summary>
		/// Labels listed in PublicType order; index 0, "Free", is the same value the handlers treat
		/// as an open club.
		/// </summary>
		protected string[] _publicTypeName = new string[] {"Free", "공개", "비공개"};
		protected string _subMainLink;
		/// <summary>
		/// Rows already handled by whichever control is binding. Each ItemDataBound handler acts
		/// only while the bound source has more rows than this, so it must be reset to 0 before
		/// another control binds.
		/// </summary>
		private int _dataBoundCount = 0;
		private bool _isAdmin;
		private string _userId;
		private PelvoRa.Components.ClubsDB _db;
		#endregion
		
		#region Properties
		#endregion

		#region Event Handlers
		private void Page_Load(object sender, System.EventArgs e)
		{
			// These are set on every request, postbacks included, because btnSearch_Click and the
			// grid's ItemDataBound handler read _db, _userId and _isAdmin.
			_userId = Page.User.Identity.Name;
			_isAdmin = ClubsUtil.CheckUserIsAdmin(_userId);
			_subMainLink = this.GetLink("클럽서브메인");
			_db = new PelvoRa.Components.ClubsDB();

			if (!IsPostBack)
			{
				DataSet ds = _db.GetClubListOrderByCreatedDate();

				datlstNewClubs.DataSource = ds.Tables[0].DefaultView;
				datlstNewClubs.DataBind();
				// Reset between the two bindings: after three newest clubs the counter is 3, and
				// without this a three-row best-clubs list would fail the 3 > 3 test and get no
				// links.
				_dataBoundCount = 0;

				ds = _db.GetClubListOrderByMemberCount();

				datlstBestClubs.DataSource = ds.Tables[0].DefaultView;
				datlstBestClubs.DataBind();

				// Enter키 누른 Event를 catch하여 btnSearch가 click되도록 한다.
				txtSearch.Attributes["onkeypress"] = "if (event.keyCode==13 && Page_ClientValidate()) {" +
					this.Page.GetPostBackEventReference(btnSearch) + ";return false;}";
			}
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			// InitializeComponent runs first so the Load handler is attached before the base class
			// raises Load.
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			this.datlstNewClubs.ItemDataBound += new System.Web.UI.WebControls.DataListItemEventHandler(this.datlstNewClubs_ItemDataBound);
			this.datlstBestClubs.ItemDataBound += new System.Web.UI.WebControls.DataListItemEventHandler(this.datlstBestClubs_ItemDataBound);
			this.pgrskngrdClubList.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.pgrskngrdClubList_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		/// <summary>
		/// Builds the club link and the join anchor for each newest-club row from login state,
		/// admin flag, PublicType and membership.
		/// </summary>
		private void datlstNewClubs_ItemDataBound(object sender, System.Web.UI.WebControls.DataListItemEventArgs e)
		{
			if(e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem) 
			{
				// Example: with a three-row source the test passes for counts 0, 1 and 2, and the
				// count ends at 3.
				if(((System.Collections.ICollection)((DataList)sender).DataSource).Count > _dataBoundCount)
				{
					string lnk = string.Empty;
					DataRowView dr = (DataRowView)e.Item.DataItem;
					byte publicType = (byte)dr["PublicType"];
					int cid = (int)dr["ID"];
					HtmlAnchor hacJoin = (HtmlAnchor)(e.Item.FindControl("hacJoin"));

					if(!Request.IsAuthenticated)	// Login을 안 했으면
					{
						hacJoin.Attributes["href"] = "javascript:NotYetLogined();";
						lnk = "javascript:NotYetLogined()";
					}
					else if (_isAdmin || publicType == 0)	// 시삽이거나 Free클럽이면 무조건 가입한 것으로 본다.
					{
						// Admins and free clubs always get the direct sub-main link; the join
						// anchor stays active unless CheckClubUser returns exactly 1.
						lnk = _subMainLink + "&clubId=" + cid;
						int result = _db.CheckClubUser(cid, _userId);
						if(result == 1)
							hacJoin.Disabled = true;
						else
							hacJoin.Attributes["href"] = "javascript:OpenWin(" + cid.ToString() + ")";
					}
					else
					{
						int result = _db.CheckClubUser(cid, _userId);
						// Only 1, -1 and 0 are handled; any other result leaves lnk empty and the
						// join anchor unchanged.
						switch(result)
						{
							case 1:		// 클럽회원이면
								lnk = _subMainLink + "&clubId=" + cid;
								hacJoin.Disabled = true;
								break;
							case -1:		// 가입했지만 승인을 받지 못했으면
								lnk = "javascript:DoNotAccess()";
								hacJoin.Attributes["href"] = "javascript:OpenWin(" + cid.ToString() + ")";
								break;
							case 0:		// 가입하지 않았으면
								lnk = "javascript:NotYetAgreement(" + cid + ")";
								hacJoin.Disabled = true;
								break;
						}
					}
					// Set after the branches so every row, the not-logged-in case included, gets
					// whichever lnk was chosen.
					HtmlAnchor hacClubLnk = (HtmlAnchor)(e.Item.FindControl("hacClubLnk"));
					hacClubLnk.Attributes["href"] = lnk;

					_dataBoundCount++;
				}
			}
		}

		/// <summary>
		/// Same rules as datlstNewClubs_ItemDataBound, applied to the most-members list; it relies
		/// on the counter reset in Page_Load.
		/// </summary>
		private void datlstBestClubs_ItemDataBound(object sender, System.Web.UI.WebControls.DataListItemEventArgs e)
		{
			if(e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem) 
			{
				if(((System.Collections.ICollection)((DataList)sender).DataSource).Count > _dataBoundCount)
				{
					string lnk = string.Empty;
					DataRowView dr = (DataRowView)e.Item.DataItem;
					byte publicType = (byte)dr["PublicType"];
					int cid = (int)dr["ID"];
					HtmlAnchor hacJoin = (HtmlAnchor)(e.Item.FindControl("hacJoin"));

					if(!Request.IsAuthenticated)	// Login을 안 했으면
					{
						hacJoin.Attributes["href"] = "javascript:NotYetLogined();";
						lnk = "javascript:NotYetLogined()";
					}
					else if (_isAdmin || publicType == 0)	// 시삽이거나 Free클럽이면 무조건 가입한 것으로 본다.
					{
						lnk = _subMainLink + "&clubId=" + cid;
						int result = _db.CheckClubUser(cid, _userId);
						if(result == 1)
							hacJoin.Disabled = true;
						else
							hacJoin.Attributes["href"] = "javascript:OpenWin(" + cid.ToString() + ")";
					}
					else
					{
						int result = _db.CheckClubUser(cid, _userId);
						switch(result)
						{
							case 1:		// 클럽회원이면
								lnk = _subMainLink + "&clubId=" + cid;
								hacJoin.Disabled = true;
								break;
							case -1:		// 가입했지만 승인을 받지 못했으면
								lnk = "javascript:DoNotAccess()";
								hacJoin.Attributes["href"] = "javascript:OpenWin(" + cid.ToString() + ")";
								break;
							case 0:		// 가입하지 않았으면
								lnk = "javascript:NotYetAgreement(" + cid + ")";
								hacJoin.Disabled = true;
								break;
						}
					}
					HtmlAnchor hacClubLnk = (HtmlAnchor)(e.Item.FindControl("hacClubLnk"));
					hacClubLnk.Attributes["href"] = lnk;

					_dataBoundCount++;
				}
			}
		}

		/// <summary>
		/// Runs on postback after Page_Load has rebuilt _db and the user fields, which the grid's
		/// ItemDataBound handler then reads.
		/// </summary>
		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			DataSet ds = null;

			// The radio index picks the column to search: 0 subject, 1 intro HTML, 2 sysop id.
			switch(rdobtnlstSearchMethod.SelectedIndex)
			{
				case 0:
					ds = _db.GetClubListWhereSubject(txtSearch.Text);
					// The search text is HTML-encoded because a Label writes its Text into the
					// page as markup.
					lblSearchCondition.Text = "클럽명=" + HttpUtility.HtmlEncode(txtSearch.Text);
					break;
				case 1:
					ds = _db.GetClubListWhereIntroHtml(txtSearch.Text);
					lblSearchCondition.Text = "클럽소개=" + HttpUtility.HtmlEncode(txtSearch.Text);
					break;
				case 2:
					ds = _db.GetClubListWhereSysopId(txtSearch.Text);
					lblSearchCondition.Text = "시삽ID=" + HttpUtility.HtmlEncode(txtSearch.Text);
					break;
			}

			// Hides the first placeholder and shows the second, switching the page from the two
			// lists to the result grid.
			PlaceHolder1.Visible = false;
			Placeholder2.Visible = true;
			
			// _dataBoundCount is still 0 here because the lists are not rebound on postback, so
			// every grid row passes the count test.
			pgrskngrdClubList.DataSource = ds.Tables[0].DefaultView;
			pgrskngrdClubList.DataBind();
			
		}
		
		private void pgrskngrdClubList_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			if(e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem) 
			{
				if(((System.Collections.ICollection)((DataGrid)sender).DataSource).Count > _dataBoundCount)
				{
					string lnk = string.Empty;
					// The club id is read from the first cell's text, not the data row, so that
					// column must hold the plain numeric id.
					int cid = Convert.ToInt32(e.Item.Cells[0].Text);
					DataRowView dr = (DataRowView)e.Item.DataItem;
					byte publicType = (byte)dr["PublicType"];
					// In the grid the join control is an input button, so the actions go on
					// onclick instead of href.
					HtmlInputButton btnJoin = (HtmlInputButton)(e.Item.Cells[1].FindControl("btnJoin"));

					if(!Request.IsAuthenticated)	// Login을 안 했으면
					{
						btnJoin.Attributes["onclick"] = "NotYetLogined();";
						lnk = "javascript:NotYetLogined()";
					}
					else if (_isAdmin || publicType == 0)	// 시삽이거나 Free클럽이면 무조건 가입한 것으로 본다.
					{
						lnk = _subMainLink + "&clubId=" + cid;
						int result = _db.CheckClubUser(cid, _userId);
						if(result == 1)
							btnJoin.Disabled = true;
						else
							btnJoin.Attributes["onclick"] = "OpenWin(" + cid.ToString() + ")";
					}
					else
					{
						int result = _db.CheckClubUser(cid, _userId);
						switch(result)
						{
							case 1:		// 클럽회원이면
								lnk = _subMainLink + "&clubId=" + cid;
								btnJoin.Disabled = true;
								break;
							case -1:		// 가입했지만 승인을 받지 못했으면
								lnk = "javascript:DoNotAccess()";
								btnJoin.Attributes["onclick"] = "OpenWin(" + cid.ToString() + ")";
								break;
							case 0:		// 가입하지 않았으면
								lnk = "javascript:NotYetAgreement(" + cid + ")";
								btnJoin.Disabled = true;
								break;
						}
					}
					HtmlAnchor hacClubLnk = (HtmlAnchor)(e.Item.Cells[1].FindControl("hacClubLnk"));
					hacClubLnk.Attributes["href"] = lnk;

					// Counts the row so the guard above stops once every source row is handled.
					_dataBoundCount++;
				}
			}
		}
		#endregion

		#region Methods
		#endregion
	}
}
