/*
 * Shows one club board post chosen by PID, which the parent sets before Load. Board settings come
 * from a cache keyed "BoardClubTableInfo"+TableId, or from the database, which also fills the
 * cache. The post row is read by column position: 0 writer, 1 subject, 2 date, 3 body, 4 views, 6
 * body mode, 9 writer id, 10 avatar flag, 11 expression. Page_Load fills the labels and the
 * avatar. It counts the view unless the session marks this URL, and it decides edit, delete and
 * reply rights. Last, it lists attachments and wires the back-to-list and delete-confirm buttons.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using PelvoRa.Components;
using System.Data.SqlClient;
using MyWebLibs.Utilities;

namespace PelvoRa.Clubs.Board
{
	/// <summary>
	///		ClubContent에 대한 요약 설명입니다.
	/// </summary>
	public abstract class ClubContent : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Button btnEdit;
		protected System.Web.UI.WebControls.Button btnReply;
	
		#region 컨트롤 페이지 매개변수
		/// <summary>
		/// Filled from the enclosing ClubContentGroup only when editing is allowed; it becomes the
		/// first part of the delete argument.
		/// </summary>
		protected int _mid;
		#endregion
		
		#region 웹폼 디자이너에 필요한 변수
		protected System.Web.UI.WebControls.Label lblContent;
		protected System.Web.UI.WebControls.Label lblViewed;
		protected System.Web.UI.WebControls.Label lblRegDate;
		protected System.Web.UI.WebControls.Label lblWriter;
		protected System.Web.UI.WebControls.Label lblSubject;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnToList;
		protected System.Web.UI.WebControls.PlaceHolder plachdrFiles;
		protected System.Web.UI.WebControls.LinkButton lnkbtnDelete;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnImitationDelete;
		protected PelvoRa.Avatar.AvatarPlugIn Avatarplugin1;
		#endregion

		#region 컨트롤 페이지 프라퍼티
		protected int _pid;
		public int PID{get{return _pid;}set{_pid=value;}}
		#endregion
		
		#region 컨트롤 페이지 내부변수
		private BoardClubInfo _blInfo;
		#endregion
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			BoardClubDB blBoard = new BoardClubDB(); 
		    int tableId = Convert.ToInt32(Request.Params["TableId"]);
			_blInfo = (BoardClubInfo)GetObjectFromCache("BoardClubTableInfo"+tableId);
			if (_blInfo==null)
			{
				_blInfo=blBoard.GetBoardInfo(tableId);
				// The 30 is passed as the cache lifetime argument; later loads with the same
				// TableId reuse this object.
				SetObjectToCache("BoardClubTableInfo"+tableId,_blInfo,30);
			}
			
			SqlDataReader reader = blBoard.GetContent(_blInfo.BBSTable,_pid);
			// With no row for this PID, the control returns early and leaves its labels empty and
			// its buttons unwired.
			if (!reader.Read())
			{
				reader.Close();
				return;
			}
			
			// Mode 0 is plain text: it is HTML-encoded and newlines become <br>, so "a<b\nc" shows
			// as "a&lt;b<br>c". Any other mode loads the body in an iframe instead.
			if (reader.GetByte(6)==0)  //글 내용보기방식이 TEXT파일일경우
				lblContent.Text = Server.HtmlEncode(reader.GetString(3)).Replace("\n","<br>");   //텍스트로 출력
			else  //글내용 보기 방식이 HTML 파일일 경우
			{
				//HTML 페이지를 보여줄 Iframe를 생성하여 자식컨트롤단에 삽입한다.
				string url = "/Clubs/Board/GetClubHTMLContent.aspx?PID="+_pid.ToString()+
					"&Table="+_blInfo.BBSTable+"&bypass=true";
				LiteralControl ctlLiteral = new LiteralControl(
					"<iframe src=\""+url+"\" frameborder=0 scrolling=auto width=100% height=500 "+
					"topmargin=0 leftmargin=10 marginheight=0 marginwidth=0 "+
					"name=\"Content\" allowtransparency=\"true\"></iframe>");
				// A Label that has child controls renders them instead of its Text, so the iframe
				// replaces the content.
				lblContent.Controls.Clear();
				lblContent.Controls.Add(ctlLiteral);
			}

			lblWriter.Text = Server.HtmlEncode(reader.GetString(0));
			lblSubject.Text = Server.HtmlEncode(reader.GetString(1));
			lblRegDate.Text = reader.GetDateTime(2).ToString();
			lblViewed.Text = reader.GetInt32(4).ToString();

			// Column 10 turns the avatar on; the writer id and expression byte from columns 9 and
			// 11 feed AvatarPlugIn.
			if (reader.GetBoolean(10))
			{
				//아바타 표시 컨트롤 초기화
				Avatarplugin1.UserID=reader.GetString(9);
				Avatarplugin1.Expression=(reader.GetByte(11)).ToString();
			}
			else
				Avatarplugin1.Visible=false;

			//조회수 증가
			Object en = Session["ClubForVistedIncrease"];
			if (en==null) en=string.Empty;
			// ClubContentBody stores Request.RawUrl in this session key at PreRender, so a
			// postback or reload of the same URL does not count another view.
			string rawUrl = (string)en;
			if (rawUrl != Request.RawUrl)
				blBoard.IncVisted(_blInfo.BBSTable,_pid);

			// 클럽 정보를 가져온다.
			int clubId = CommonMethods.RequestInt(Request.Params["clubId"],-1);
			ClubInfo club = ClubsUtil.GetClubInfo(this,clubId);
			//수정/삭제할 권한 체크
			string id = this.Page.User.Identity.Name;
			bool canEdit = false;
			bool canReply = true;
			//접근권한체크
			if (_blInfo.BBSType==0)
				canEdit = canReply = ClubsUtil.CheckUserAuthorityForGongJi(id,club,_blInfo);
			else if (reader.GetString(9).Trim() == id)
				canEdit = true;
			else if (ClubsUtil.CheckUserAuthority(id,club))
				canEdit = true;
			else
				canEdit = false;

			if (canEdit && canReply!=false)
			{
				// The cast assumes the grandparent of this control's parent is a ClubContentGroup;
				// any other nesting throws InvalidCastException.
				_mid = ((ClubContentGroup)this.Parent.Parent.Parent).GroupInfo.MID;

				// The delete argument has the form "mid:pid:table"; edit and reply use
				// "pid:boardId".
				lnkbtnDelete.CommandArgument=_mid.ToString()+":" 
					+_pid.ToString()+":"+_blInfo.BBSTable;
				// The visible button asks for confirmation and then posts back as the hidden
				// delete link, using its UniqueID.
				btnImitationDelete.Attributes["onclick"]="_BelvoTro_ClubDeleteConfirm('"
					+this.lnkbtnDelete.UniqueID+"')";
				btnEdit.CommandArgument=_pid.ToString()+":"+_blInfo.BBSID;
			}	
			else
			{
				btnImitationDelete.Disabled=true;
				btnEdit.Enabled=false;
			}
			
			//답변 권한이 있을 경우에만 답변 버튼 표시
			if (canReply) 
				btnReply.CommandArgument=_pid.ToString()+":"+_blInfo.BBSID;
			else
				btnReply.Visible=false;

			//파일을 표시하는 부분
			#region 파일 목록 그리기
			reader.Close();
			// Attachment rows give the file name (column 0) and an integer (column 1) that is
			// shown in parentheses, e.g. "a.txt(1024)".
			reader = blBoard.GetFileInfo(_blInfo.BBSTable,_pid);
			while(reader.Read())
			{
				HyperLink hypFile = new HyperLink();
				
				hypFile.NavigateUrl = "/Clubs/Board/GetClubImage.ashx?bypass=true&mode=download"
					+ "&PID="+PID
					+ "&Table="+_blInfo.BBSTable
					+ "&FileName=" + reader.GetString(0);
				hypFile.Text = Server.HtmlEncode(reader.GetString(0)) + "("+ reader.GetInt32(1).ToString() + ")";
				plachdrFiles.Controls.Add(hypFile);
				plachdrFiles.Controls.Add(new LiteralControl("&nbsp;&nbsp;"));
			}
			reader.Close();
			#endregion

			string querys = ClubsUtil.GetGenParam();
			// The list URL is built from the board's list page plus the shared club parameters,
			// TableId and clubId.
			btnToList.Attributes["onclick"]="window.location.href='"
				+GetLink(_blInfo.BBSPageNameList)+"&"
				+querys+"&TableId="+_blInfo.BBSID+"&clubId="+clubId+"'";
			this.Page.RegisterClientScriptBlock("ClubDeleteConfirmScript",ClubDeleteConfirmScript);
		}

		/// <summary>
		/// Script that shows a confirmation dialog and, when the user accepts, fires __doPostBack
		/// for the given control id.
		/// </summary>
		private string ClubDeleteConfirmScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
<!--
function _BelvoTro_ClubDeleteConfirm(id)
{{
		if (window.confirm(""게시물을 정말 삭제하시겠습니까?""))
			__doPostBack(id,'');
}}
//-->
</SCRIPT>
";
		#region 웹폼 디자이너에 의해 생성된 코드입니다.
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
