/*
 * Renders a lecture board as a header panel built from the board's settings, followed by a
 * DataList bound to groups of ids parsed from the query string. The board settings are looked up
 * by the TableId parameter and cached per table id. On first load, every query key beginning with
 * "group" is parsed into a GroupInfo. The resulting list is kept in ViewState so postbacks rebind
 * the same groups. Just before the list renders, the raw URL is stored in session.
 */
namespace PelvoRa.NewStudy.Lacture
{
	using System;
	using System.Collections;
	using System.Web.UI;
	using MyWebLibs.Utilities;
	using PelvoRa.Components;

	/// <summary>
	/// Summary description for ContentBody.
	/// </summary>
	public abstract class ContentBody : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.DataList BodyList;
		protected System.Web.UI.WebControls.Panel pnlHeader;

		//fields
		BoardLactureInfo _blInfo;

		// parsed the querystring "packages".
		ArrayList _parsedParams;
		private void Page_Load(object sender, System.EventArgs e)
		{
			// 여기에 사용자 코드를 배치하여 페이지를 초기화합니다.
			int tableId = CommonMethods.RequestInt(Request.Params["TableId"],-1);
			_blInfo = (BoardLactureInfo)GetObjectFromCache("BoardLactureTableInfo"+tableId );
			if(_blInfo==null){
				BoardLactureDB boardDB = new BoardLactureDB();
				_blInfo = boardDB.GetBoardInfo(tableId);
				SetObjectToCache("BoardLactureTableInfo"+tableId,_blInfo,30);
			}
			pnlHeader.Style["text-align"]="center";
			
			// Display type 0 shows the subject as bold 16px text, 1 shows an image from the stored
			// path, and 2 inserts the stored HTML as is; any other value leaves the header empty.
			switch (_blInfo.BBSDisplayType){
				case 0:
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSSubject));
					pnlHeader.Style["font-size"]="16px";
					pnlHeader.Style["font-weight"]="bold";
					break;
				case 1:
					pnlHeader.Controls.Add(new LiteralControl("<img src='"+ _blInfo.BBSImage + "' />"));
					break;
				case 2:
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSHtml));
					break;
			}
				
			// initial data
			if(!IsPostBack){
				ArrayList arr_QueryStringKey = new ArrayList();
				foreach(string key in Request.QueryString.AllKeys)
					if(key!=null && key.StartsWith("group"))
						arr_QueryStringKey.Add(key);

				
				_parsedParams = new ArrayList();
				foreach(string value in arr_QueryStringKey){						
					string line = Request.QueryString[value];
					// Each value must have the form groupId:firstId,id,...; for example,
					// group1=3:10,11,12 yields GroupID 3 with ids 10, 11 and 12. A missing colon
					// throws, and so does any non-numeric part, through Convert.ToInt32.
					string[] lines = line.Split(new char[]{':'});
					if(lines.Length != 2) throw new Exception(value+"의 형식이 올바르지 않습니다.");
					string[] lines2 = lines[1].Split(new char[]{','});					
					if(lines.Length <1) throw new Exception(value+"의 형식이 올바르지 않습니다.");
					GroupInfo groupInfo = new GroupInfo( Convert.ToInt32(lines[0]) , Convert.ToInt32(lines2[0]) );
					for(int i=1;i<lines2.Length;i++)
						groupInfo.AddId( Convert.ToInt32( lines2[i] ) );
					this._parsedParams.Add(groupInfo);
				}
				// GroupInfo is Serializable, which lets this list of groups be stored in
				// ViewState.
				this.ViewState["parsedParams"]=_parsedParams;	
			}
			else _parsedParams = (ArrayList)this.ViewState["parsedParams"];
				
			BodyList.DataSource=_parsedParams;
			
			BodyList.DataBind();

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
			this.BodyList.PreRender += new System.EventHandler(this.BodyList_PreRender);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

	
		private void BodyList_PreRender(object sender, System.EventArgs e)
		{
			// 방문자 증가
			Session["LactureForVistedIncrease"]=Request.RawUrl;
		}

	}
}
