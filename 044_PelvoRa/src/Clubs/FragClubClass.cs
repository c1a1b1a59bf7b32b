using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using PelvoRa.Components;
using MyWebLibs.Utilities;

namespace PelvoRa.Clubs
{
	/// <summary>
	///		FragClubClass에 대한 요약 설명입니다.
	/// </summary>
    public abstract class FragClubClass : PortalModuleControlEx
	{
        protected DataList datlstClubClass;
        protected string _LinkPath;

		private void Page_Load(object sender, System.EventArgs e)
		{
            _LinkPath = GetLink("클럽리스트");

            ClubsDB objClbDB = new ClubsDB();
            SqlDataReader myReader = objClbDB.GetClubsClass();
            try
            {
                datlstClubClass.DataSource = myReader;
                datlstClubClass.DataBind();
            }
            finally
            {
                myReader.Close();
            }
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
