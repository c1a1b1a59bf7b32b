using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace PelvoRa.NewStudy.DownloadBoard
{
	// 입력
	public class ContentData 
	{
		public string ID;
		public string WriterID;
		public string WriterName;
		public string Subject;
		public string FilePath;
		public int Language;
		public int Target;
		public string Rating;
		public string VoteCount;
		public string CommentCount;
		public string Description;
		public string Catagory;
		public string RegDate;
		public string DownloadCount;
	}
	
	/// <summary> 
	///		Content에 대한 요약 설명입니다.
	/// </summary>
	public abstract class Content : PortalModuleControlEx
	{
		#region Private Valuse
		private string[] languages = {"C#.NET","VB.NET","Managed C++","Mixed"};
		private string[] targets = {"초급자","중급자","고급자"};
		protected System.Web.UI.WebControls.HyperLink LinkToFile;
		protected string _ID;
		protected string _WriterID;
		protected string _WriterName;
		protected string _Subject;
		protected string _FilePath;
		protected string _Language;
		protected string _RatingImgPath;
		protected string _VoteCount;
		protected string _CommentCount;
		protected string _Description;
		protected System.Web.UI.WebControls.Label ContentID;
		protected string _RegDate;
		protected string _DownloadCount;
		protected string _Target;
		// 'CommonMethods.ApplicationPath(Me.Page)'을 사용할 경우 VirtualDir이 /인 관계로 '//Download/GetDownloadFile.ashx?file=...'
		// 이렇게 되어 다운로드가 안됩니다.
		protected string _Page;
		protected System.Web.UI.WebControls.HyperLink hyplnkEdit;
		protected System.Web.UI.WebControls.LinkButton lnkbtnDelete;
		private string _returnParams;
		protected System.Web.UI.HtmlControls.HtmlAnchor anchorImitationDelete;
		#endregion
		private string DownloadDeleteConfirmScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
<!--
function _BelvoTro_DownloadDeleteConfirm(id)
{{
		if (window.confirm(""게시물을 정말 삭제하시겠습니까?""))
			__doPostBack(id,'');
}}
//-->
</SCRIPT>
";

		#region Public Values
		public ContentData content
		{
			set
			{
				// 불필요한 형변환을 피하기 위해
				// 한번 ID를 읽으면 ListView.aspx 에 다시 보낼때 Const값들로 만들어 =>  바로 전 단계의 데이터로(같은 값) 리턴시키기위해
				// 다시 값을 쓰지 않고 ViewState를 사용한다.
				// ListView.aspx  - Row 를 누름 => 이것을 실행 => 이동.
				_ID = value.ID;
				ViewState["ID"] = _ID;

				_WriterID = value.WriterID;
				_WriterName = value.WriterName;
				// WebControls 에 Literal 방식으로 기입하지 않을때 반드시 해줘야함
				_Subject = Server.HtmlEncode(value.Subject);
				//-면 원래값에서 파일에 대한 경로를 Encoding 하여 전송=> 정확한 값을 기록하지 않았을 때 DB에서는
				//통과하지만 GetDownloadFile.ashx 에서는 해당 파일을 찾을 수 없기 때문에 다운로드할 수 없음
				//==>뷰에서 보여줄때는 파일 확장자명만 기록하여 보여준다.
				_FilePath = "GetDownloadFile.ashx?id=" + _ID + "&file=" + value.FilePath + "&bypass=true";
				_Language = languages[value.Language];
				_Target = targets[value.Target];
				_RatingImgPath = "Rate" + value.Rating + ".gif";
				_VoteCount = value.VoteCount;
				_CommentCount = value.CommentCount;
				// '\n'을 "<br>"로 필환 하지 않으면 그대로 한줄로 표시.
				_Description = Server.HtmlEncode(value.Description).Replace("\n","<br>");
				_RegDate = value.RegDate;
				_DownloadCount = value.DownloadCount;
			}
		}

		public string ReturnParams
		{
			get
			{
				return _returnParams;
			}
			set
			{
				_returnParams = value;
			}
		}
		#endregion
		#region PageEvents
		private void Page_Load(object sender, System.EventArgs e)
		{
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			if (this.Page.User.Identity.Name == _WriterID.Trim())
			{
				// 버튼을 눌렀을 때 리턴되기 전에 미리 링크를 만듦.
				if (! IsPostBack)
					hyplnkEdit.NavigateUrl = GetLink("자료실글수정")+"&id="+_ID;
				else
					hyplnkEdit.NavigateUrl = GetLink("자료실글수정")+"&id="+_ID;


				DownloadDeleteConfirmScript = string.Format(DownloadDeleteConfirmScript, Page.GetPostBackEventReference(this.lnkbtnDelete,""));
				Page.RegisterClientScriptBlock("DownloadDeleteConfirmScript", DownloadDeleteConfirmScript);
				anchorImitationDelete.Attributes["href"] = "javascript:_BelvoTro_DownloadDeleteConfirm('"+lnkbtnDelete.UniqueID+"')";

			}
			else
			{
				anchorImitationDelete.Disabled = true;
				hyplnkEdit.NavigateUrl = "";
			}
		}
		#endregion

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
			this.lnkbtnDelete.Command +=new CommandEventHandler(lnkbtnDelete_Command);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender +=new EventHandler(Page_PreRender);
		}
		#endregion

		private void lnkbtnDelete_Command(object sender, System.Web.UI.WebControls.CommandEventArgs e)
		{
			int id = Convert.ToInt32(ViewState["ID"]);
			PelvoRa.Components.DownloadDB DownloadDB = new PelvoRa.Components.DownloadDB();
			//Cache : 에 DS를 살린다. 없을 경우 새로만든다.
			PelvoRa.TypedDataSet.DownloadDS DownloadDS = (PelvoRa.TypedDataSet.DownloadDS) GetObjectFromCache("DownloadDS");
			if (DownloadDS == null)
			{
				DownloadDS = DownloadDB.CreateDownloadDS();
				SetObjectToCache("DownloadDS",DownloadDS,30);
			}
			//작성자 본인의 게시물만 지울 수 있다.
			PelvoRa.TypedDataSet.DownloadDS.DownloadBoardRow drw = DownloadDS.DownloadBoard.FindBydnID(id);
			if (drw == null || drw.dnWriterID.Trim() != this.Page.User.Identity.Name)
			{
				MyWebLibs.Utilities.CommonMethods.PrintMsgBack("삭제 권한이 없습니다.");
				return;
			}
			int wrongInput = DownloadDB.DeleteUpload(DownloadDS, id);
			if (wrongInput == -1)
				MyWebLibs.Utilities.CommonMethods.PrintMsgBack("딸린 데이터가있어서 지울수 없습니다.");
		}
	}
}
