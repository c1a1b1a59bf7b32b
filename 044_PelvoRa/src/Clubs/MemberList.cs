using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using System.Data.SqlClient;
using PelvoRa.Components;
using MyWebLibs.Utilities;
using MyWebLibs.ServerControls;

namespace PelvoRa.Clubs
{
	/// <summary>
	///		MemberList에 대한 요약 설명입니다.
	/// </summary>
	public abstract class MemberList : PortalModuleControlEx
	{
        protected PagerSkinGrid pagerskngrdMemberList;
        protected Label lblMemberCount;

        int _clubId;

		private void Page_Load(object sender, System.EventArgs e)
		{
            _clubId = CommonMethods.RequestInt(Request.Params["clubId"], -1);
			
			if(!IsPostBack)
                BindData();
		}

        private void BindData()
        {
            ClubsDB objClbDB = new ClubsDB();
            DataSet ds = objClbDB.GetClubUserList(_clubId);
            pagerskngrdMemberList.DataSource = ds.Tables[0].DefaultView;
            pagerskngrdMemberList.DataBind();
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
		///		디자이너 지원에 필요한 메서드입니다. 
		///		이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
            this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
