using System;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace PelvoRa.NewStudy.DownloadBoard
{
	/// <summary>
	///		DownloadMainFragment에 대한 요약 설명입니다.
	/// </summary>
	public abstract class DownloadMainFragment : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Image imgTitle;
		protected System.Web.UI.WebControls.DataList datlstSimple;
		private void Page_Load(object sender, System.EventArgs e)
		{
			//보여줄 Subject 리스트 
			datlstSimple.DataSource = CtrateDataSource();
			//Post Back 무시하고 값을 로딩한다.
			this.DataBind();
		}

		private System.Collections.ICollection CtrateDataSource()
		{
			//인식시킬 DataTable
			DataTable dt = new DataTable();
			dt.Columns.Add(new DataColumn("Subject",typeof(System.String)));
			dt.Columns.Add(new DataColumn("Writer",typeof(System.String)));
			//Subjet 최신 게시물 7개를 조회하여 이 DataTable에 담는다 <= 성능위해 DataReader 사용
			DataRow drw;
			PelvoRa.Components.DownloadDB DownloadDB = new PelvoRa.Components.DownloadDB();
			using (System.Data.SqlClient.SqlDataReader sdr = DownloadDB.GetSqlRecentSubject(7))
			{
				while (sdr.Read())
				{
					drw = dt.NewRow();
					drw[0] = sdr["dnSubject"].ToString();
					drw[1] = sdr["dnWriterName"].ToString();
					dt.Rows.Add(drw);
				}
			}
			//연시 리스트 팝퓰레이트 시키는 곳으로 리턴해준다.
			DataView dv = new DataView(dt);
			return dv;
		}

		#region 웹 폼 디자이너에서 생성한 코드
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
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
