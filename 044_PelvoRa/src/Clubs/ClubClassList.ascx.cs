namespace PelvoRa.Clubs
{
	using System;
	using System.Data;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using PelvoRa.Components;
	using MyWebLibs.Utilities;
	
	public abstract class ClubClassList : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Label lblClassCategory;
		protected MyWebLibs.ServerControls.PagerSkinGrid pgrskngrdClubList;

		protected string[] _publicTypeName = new string[] {"Free", "공개", "비공개"};
		protected string _subMainLink;
		private int _dataBoundCount = 0;
		private ClubsDB _db;
		private string _userId;
		private bool _isAdmin;

		private void Page_Load(object sender, System.EventArgs e)
		{
			_isAdmin = ClubsUtil.CheckUserIsAdmin(Page.User.Identity.Name);

			if ( ! IsPostBack )
			{
				// 클럽 분류 아이디를 가져온다.
                int classId = CommonMethods.RequestInt(Request.Params["classId"], -1);

				if ( classId == -1 )
                    throw new Exception("이 페이지는 classId 파라메터가 필요합니다.");

				pgrskngrdClubList.CurrentPageIndex = CommonMethods.RequestInt(Request.Params["page"], 0);

				_db = new ClubsDB();
				
				// 클럽 분류에 해당하는 이름'만' 넣는다. 본라 그 클럽분류에 해당하는 리스트까지 넣지 않는다. 
				SqlDataReader reader = _db.GetClass(classId);
				reader.Read();
				lblClassCategory.Text = reader["Name"].ToString();
				reader.Close();
				ViewState["classId"] = classId;

				// 이하는 해당 분류에 속하는 클럽 리스트다.
				_subMainLink = GetLink("클럽서브메인");
				BindData();
			}
		}

		private void BindData()
		{
			DataSet ds = _db.GetClubList((int)ViewState["classId"]);

			_userId = Page.User.Identity.Name;
		
			pgrskngrdClubList.DataSource = ds.Tables[0].DefaultView;
			pgrskngrdClubList.DataBind();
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
			this.pgrskngrdClubList.ItemDataBound += new System.Web.UI.WebControls.DataGridItemEventHandler(this.pgrskngrdClubList_ItemDataBound);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void pgrskngrdClubList_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
		{
			if ( e.Item.ItemType == ListItemType.Item
				|| e.Item.ItemType == ListItemType.AlternatingItem )
			{
				if ( ((System.Collections.ICollection)((DataGrid)sender).DataSource).Count > _dataBoundCount )
				{
					string link = string.Empty;
					int clubId = Convert.ToInt32(e.Item.Cells[0].Text);
					DataRowView drView = (DataRowView)e.Item.DataItem;

					byte publicType = (byte)drView["PublicType"];

					HtmlInputButton btnJoin = 
						(HtmlInputButton) e.Item.Cells[1].FindControl("btnJoin");

					if ( ! Request.IsAuthenticated )
					{
						// 로그인을 하지 않았을 경우(비공개와 관계없이) 클럽 서브메인으로 들어가는 것을 제한한다.
						btnJoin.Attributes["onclick"] = "NotYetLogined();";
						link = "javascript:NotYetLogined()";
					}
					else if ( ! (_isAdmin || publicType == (byte) 0) )
					{
						switch ( _db.CheckClubUser(clubId, _userId) )
						{
							case 1 :
								link = _subMainLink
									+ "&clubId=" + clubId;
								btnJoin.Disabled = true;
								break;
							case -1 : // 가입 탈퇴자는 가입이 되지 않는다. 경고창으로 안내한다.
								link = "javascript:DoNotAccess()";
								btnJoin.Attributes["onclick"] = "OpenWin(" + clubId.ToString() + ")";
								break;
							case 0 : // 회원가입을 하지 않는 경우
								link = "javascript:NotYetAgreement("
									+ clubId + ", " + ViewState["classId"].ToString()
									+ "," + pgrskngrdClubList.CurrentPageIndex
									+ ")";

								btnJoin.Disabled = true;
								break;
						}
					}
					else
					{
						link = _subMainLink
							+ "&clubId=" + clubId;
						int checkResult = _db.CheckClubUser(clubId, _userId);
						if ( checkResult == 1 )	// 클럽가입을 한 경우, 그렇지 않음 0, 탈퇴 -1
							btnJoin.Disabled = true;
						else
							btnJoin.Attributes["onclick"] = "OpenWin(" + clubId.ToString() + ")";
					}

					HtmlAnchor clubLink = 
						(HtmlAnchor) e.Item.Cells[1].FindControl("hacClubLnk");
					clubLink.Attributes["href"] = link;

					_dataBoundCount++;
				}
			}
		}
	}
}
