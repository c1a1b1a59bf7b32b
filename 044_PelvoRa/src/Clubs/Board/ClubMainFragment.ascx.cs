/*
 * Shows a board's title image and its seven most recent subjects, indented by thread depth, in a
 * DataList. The host sets BoardID before Load. Page_Load then gets the board settings from the
 * shared cache or the database, sets the image and the _Target list link, and binds
 * CtrateDataSource.
 */
using System;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using PelvoRa.Components;
using MyWebLibs.ServerControls;


namespace PelvoRa.Clubs.Board
{
	public abstract class ClubMainFragment : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Image imgTitle;
		/// <summary>
		/// List page link, set in Page_Load before DataBind so the markup can bind it.
		/// </summary>
		protected string _Target;
		protected System.Web.UI.WebControls.DataList datlstSimple;

		private BoardClubInfo _blInfo;
		private int _boardId;

		/// <summary>
		/// The setter uses Convert.ToInt32, so null becomes 0 and non-numeric text throws; it must
		/// run before Load, which reads _boardId.
		/// </summary>
		public string BoardID
		{
			get
			{
				return this._boardId.ToString();
			}
			set
			{
				this._boardId = Convert.ToInt32(value);
			}
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			// 여기에 사용자 코드를 배치하여 페이지를 초기화합니다.
			_blInfo = (BoardClubInfo) GetObjectFromCache ("BoardClubTableInfo" + this._boardId);

			if (_blInfo == null)
			{
				BoardClubDB bldb = new BoardClubDB();
				_blInfo = bldb.GetBoardInfo(this._boardId);
				this.SetObjectToCache("BoardClubTableInfo" + this._boardId, _blInfo, 30);
			}
			
			imgTitle.ImageUrl = _blInfo.BBSImage;
			_Target = GetLink(_blInfo.BBSPageNameList);

			datlstSimple.DataSource = CtrateDataSource();
			DataBind();
		}

		private System.Collections.ICollection CtrateDataSource()
		{
			DataTable dt = new DataTable();
			dt.Columns.Add(new DataColumn("Subject", typeof(string)));
			dt.Columns.Add(new DataColumn("Writer" , typeof(string)));

			DataRow dr;
			BoardClubDB bl = new BoardClubDB();
			// Asks for seven rows; TreeID must be an int for the cast, and each level adds two
			// non-breaking spaces.
			SqlDataReader dataReader = bl.GetSqlRecentSubject(_blInfo.BBSTable, 7);
			
			try
			{
				while (dataReader.Read())
				{
					dr = dt.NewRow();
					int threadSpaceCount = (int) dataReader["TreeID"];
					string space = "";
					for (int i = 0; i < threadSpaceCount; i++) space += "&nbsp;&nbsp;";
					dr[0] = space + dataReader["Subject"].ToString();
					dr[1] = dataReader["Writer"].ToString();
					dt.Rows.Add(dr);
				}
			}
			finally
			{
				// Closes the reader even when a row read or cast throws.
				dataReader.Close();
			}

			
			DataView myDataView = new DataView(dt);
			return myDataView;
		}

		#region Web 양식 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 디자이너에 의해 이 호출이 필요합니다.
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
