/*
 * Shows one post as a user control: Page_Load looks up the board settings for the request's
 * TableId, using the cache key shared with the sibling controls, and reads the post whose id the
 * container set through PID. It then fills the labels, the avatar, the attachment links and the
 * action buttons. Edit and delete buttons get colon-joined CommandArguments in the layout that
 * LactureContentGroup.ContentList_ItemCommand splits. The group id comes from that parent, three
 * levels up. Delete goes through a client-side confirm that posts back via the hidden link button.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using PelvoRa.Components;
using PelvoRa.Avatar;

using MyWebLibs.Web;

namespace PelvoRa.NewStudy.Lacture
{
	/// <summary>
	///		LactureContent에 대한 요약 설명입니다.
	/// </summary>
	public abstract class LactureContent : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.Button btnEdit;
		protected System.Web.UI.WebControls.Button btnReply;
        /// <summary>
        /// Group id read from the enclosing LactureContentGroup; it is assigned only when the
        /// viewer may edit.
        /// </summary>
        protected int _groupId;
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

		private void Page_Load(object sender, System.EventArgs e)
		{
			BoardLactureDB dba = new BoardLactureDB();

			// Request.Params searches the query string, form, cookies and server variables; a
			// missing TableId converts to 0.
			int tableId = Convert.ToInt32(Request.Params["TableId"]);

			// LactureContentGroup and LactureEdit use the same key, so any of the three can fill
			// the cache for the others.
			_blInfo = (BoardLactureInfo)GetObjectFromCache(
				"BoardLactureTableInfo" + tableId);

			if(_blInfo == null)
			{
				_blInfo = dba.GetBoardInfo(tableId);
				SetObjectToCache(
					"BoardLactureTableInfo" + tableId ,
					_blInfo , 30);
			}
			
			// Columns are read by position: 0 writer, 1 subject, 2 date, 3 body, 4 view count, 6
			// format, 9 avatar user, 10 avatar flag, 11 expression.
			SqlDataReader dr = dba.GetContent(_blInfo.BBSTable, _id );

			dr.Read();
			
			// Format 0 is plain text: it is encoded and newlines become <br>, so "a<b\nc" shows as
			// "a&lt;b<br>c". Any other format is loaded into an iframe.
			if(dr.GetByte(6) == 0)
				lblContent.Text = Server.HtmlEncode(dr.GetString(3)).Replace("\n", "<br>");
			else
			{
				string sourceUrl = "/NewStudy/Lacture/GetLactureHTMLContent.aspx?ID=" + _id.ToString() + "&Table=" + _blInfo.BBSTable + "&bypass=true";

				LiteralControl myFrame = new LiteralControl("<iframe src=\"" + sourceUrl + "\" frameborder=0 scrolling=auto width=100% height=500 topmargin=0 leftmargin=10 marginheight=0 marginwidth=0 name=\"Content\" allowtransparency=\"true\"></iframe>");
				
				// A Label that has child controls renders them instead of its Text, so the iframe
				// replaces the text body.
				lblContent.Controls.Clear();
				lblContent.Controls.Add(myFrame);
			}

			this.lblWriter.Text = Server.HtmlEncode(dr.GetString(0));
			this.lblSubject.Text = Server.HtmlEncode(dr.GetString(1));
			this.lblRegDate.Text = dr.GetDateTime(2).ToString();
			this.lblViewed.Text = dr.GetInt32(4).ToString(); 
			
			if(dr.GetBoolean(10))
			{
				Avatarplugin1.UserID = dr.GetString(9);
				Avatarplugin1.Expression = dr.GetByte(11).ToString();
			}
			else
				Avatarplugin1.Visible = false;

			object objVisitedIncrease = Session["LactureForVistedIncrease"];
			if(objVisitedIncrease == null)
				objVisitedIncrease = string.Empty;

			// An absent session value counts as empty, so the count is bumped unless the stored
			// string equals this exact raw URL.
			if((string)objVisitedIncrease != Request.RawUrl)
				dba.IncVisted(_blInfo.BBSTable, _id);

			bool isEditable;
			// Role members may always edit; on boards of type 0 the author may edit too, matched
			// by trimmed UserID against the login name.
			if(PortalSecurity.IsInRoles(_blInfo.BBSRoles))
				isEditable = true;
			else if(_blInfo.BBSType == 0 && dr["UserID"].ToString().Trim() == this.Page.User.Identity.Name)
				isEditable = true;
			else
				isEditable = false;

			// Must stay after the last dr access above, including dr["UserID"].
			dr.Close();

			if(isEditable)
			{
                // Runs only for editors and assumes this control sits exactly three parents below
                // a LactureContentGroup; otherwise the cast throws.
                _groupId = ((LactureContentGroup)Parent.Parent.Parent).GroupInfo.GroupID;
				
				// Layout is groupId:postId:table, for example "3:42:T", which the handler reads as
				// args[0], args[1] and args[2].
				lnkbtnDelete.CommandArgument = _groupId.ToString() + ":" 
					+ _id.ToString() + ":" 
					+ _blInfo.BBSTable;

				
				// The visible button only calls the confirm script; on OK the hidden link button's
				// postback carries the real delete command.
				btnImitationDelete.Attributes["onclick"] 
					= "_BelvoTro_LactureDeleteConfirm('" + lnkbtnDelete.UniqueID + "')";
				
				// Layout is postId:BBSID; the handler sends BBSID on as TableId.
				btnEdit.CommandArgument = _id.ToString() + ":" + _blInfo.BBSID;
			}
			else
			{
				btnImitationDelete.Disabled	= true;
				btnEdit.Enabled				= false;
			}

			// isEditable is reused here, so on type 0 boards anyone may reply, and on other boards
			// only editors.
			if(_blInfo.BBSType == 0)
				isEditable = true;

			if(isEditable)
				btnReply.CommandArgument = _id.ToString() + ":" + _blInfo.BBSID;
			else
				btnReply.Visible = false;
				
			SqlDataReader fileList = dba.GetFileInfo(_blInfo.BBSTable, _id);
			
			while(fileList.Read())
			{
				HyperLink tmp = new HyperLink();

				// Each attachment row gives a file name (column 0) and a number shown in
				// parentheses (column 1).
				tmp.NavigateUrl = "/NewStudy/Lacture/GetLactureImage.ashx?mode=download&ID=" + _id.ToString() 
					+ "&Table=" + _blInfo.BBSTable 
					+ "&FileName=" + fileList.GetString(0);
				
				tmp.Text		= Server.HtmlEncode(fileList.GetString(0)) + "(" + fileList.GetInt32(1) + ")";

				plachdrFiles.Controls.Add(tmp);
				plachdrFiles.Controls.Add(new LiteralControl("&nbsp;&nbsp;"));
			}
			fileList.Close();

			string genParam = LactureUtil.GetGenParam();
			
			// The list button navigates on the client side, carrying the parameters from
			// LactureUtil.GetGenParam.
			btnToList.Attributes["onclick"] = "window.location.href='" + GetLink(_blInfo.BBSPageNameList) + "&" + genParam + "'";
				
			// Registered under a fixed key, so several instances on one page emit the script only
			// once.
			Page.RegisterClientScriptBlock("LactureDeleteConfirmScript", LactureDeleteConfirmScript);
		}

		#region 웹 디자이너에서 생성한 코드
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
		
		protected int _id;
		/// <summary>
		/// The container must set this before Load, because Page_Load reads _id.
		/// </summary>
		public int PID
		{
			get { return _id; }
			set { _id = value; }
		}

		/// <remarks>
		/// 이 변수는 페이지 생명주기 동안 캐쉬할 때만 선언한다.
		/// 물론 loader에서 해도 된다..(성능 유지에 괜찮다는 얘기..)
		/// 그리고 캐쉬의 확신이 없다면 차라리 따로 db에서 값을 
		/// 가져 오는게 낫다.
		/// </remarks>		
		private BoardLactureInfo _blInfo;

        /// <summary>
        /// Defines the function that btnImitationDelete calls; it posts back for the given control
        /// id only when the user confirms.
        /// </summary>
        private string LactureDeleteConfirmScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
<!--
function _BelvoTro_LactureDeleteConfirm(id)
{{
		if (window.confirm(""게시물을 정말 삭제하시겠습니까?""))
			__doPostBack(id,'');
}}
//-->
</SCRIPT>
		";
		}
}
