/*
 * Shows a board's title image and its seven most recent subjects with writers. The board id
 * arrives through BoardID, which must be set before Load because Page_Load reads _boardId.
 * Page_Load looks up the board settings in the cache, loads and caches them on a miss, then builds
 * the list link. It fills the DataList from CtrateDataSource and binds the whole control in one
 * DataBind call.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using PelvoRa.Components;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;


namespace PelvoRa.NewStudy.DownloadBoard
{
	public abstract class MainFragment : PortalModuleControlEx
	{
		#region Web Form 디자이너에서 생성한 컨트롤입니다.
		protected System.Web.UI.WebControls.Image imgTitle;
		#endregion

		protected string _Target;
		protected System.Web.UI.WebControls.DataList datlstSimple;

		private BoardLactureInfo _blInfo;
		private int _boardId;

		/// <summary>
		/// Stored as an int, so a non-numeric string throws on set, and the getter returns the
		/// number's text rather than the string that was set.
		/// </summary>
		public string BoardID
		{
			get
			{
				return _boardId.ToString();
			}
			set
			{
				_boardId = System.Convert.ToInt32 (value);
			}
		}

		private void Page_Load (object sender, System.EventArgs e)
		{
			// 캐싱 처리해서 Show 시킨다.
			_blInfo = (BoardLactureInfo) GetObjectFromCache ("BoardLactureTableInfo" + _boardId);

			// On a cache miss the settings come from the database and are cached for 30 under the
			// same key, so later loads of this board reuse them.
			if (_blInfo == null)
			{
				BoardLactureDB b = new BoardLactureDB ();
				_blInfo = b.GetBoardInfo (_boardId);

				SetObjectToCache (
					"BoardLactureTableInfo" + _boardId, 
					_blInfo,
					30);
			}

			// 페이지 타이틀을 Show시킨다.
			imgTitle.ImageUrl = _blInfo.BBSImage;
			// Computed before the DataBind call below, so it already holds the list-page link with
			// firstAcc=true appended when binding runs.
			_Target = GetLink (_blInfo.BBSPageNameList) + "&firstAcc=true";
			// 최근 메시지를 보여준다.
			datlstSimple.DataSource = CtrateDataSource ();

			this.DataBind ();
		}


		/// <summary>
		/// Copies the seven most recent posts of the board's table into a Subject/Writer table.
		/// Each subject is indented by two non-breaking spaces per TreeID level: TreeID 0 adds
		/// none, and TreeID 2 adds four before the subject.
		/// </summary>
		private System.Collections.ICollection CtrateDataSource ()
		{
			DataTable dt = new DataTable ();

			dt.Columns.Add (new DataColumn ("Subject", typeof (string)));
			dt.Columns.Add (new DataColumn ("Writer", typeof (string)));

			DataRow dr;
			

			BoardLactureDB b = new BoardLactureDB ();
			SqlDataReader dbr = b.GetSqlRecentSubject (_blInfo.BBSTable, 7);
			
			while (dbr.Read ())
			{
				dr = dt.NewRow ();

				// dr[0]
				int tId = (int) dbr ["TreeID"];
				string str = "";

				for (int i=0; i<tId; i++)
				{
					str += "&nbsp;&nbsp;";
				}
				
				dr[0] = str + dbr["Subject"].ToString();

				// dr[1]
				dr[1] = dbr["Writer"].ToString ();

				dt.Rows.Add (dr);

			}
			dbr.Close ();

			return new DataView (dt);
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에서 필요합니다.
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
			this.Load += new System.EventHandler (this.Page_Load);
		}
		#endregion
	}
}
