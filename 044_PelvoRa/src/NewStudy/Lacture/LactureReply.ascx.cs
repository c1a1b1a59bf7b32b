/*
 * Shows a reply form for one board post and saves the reply. Page_Load loads the board info from
 * cache or database, then on the first request checks roles and keeps the return URLs and the
 * parent post id in ViewState. It also shows the original text in a hidden panel that can be
 * toggled, prefills the subject with "[Re]" and binds the avatar expressions. Both submit buttons
 * build the reply with MakeDbData, insert it along with any uploaded files, and redirect either to
 * the list or to the previous page. LactureUtil builds a "page=N" parameter from the current
 * request.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using MyWebLibs.Utilities;
using PelvoRa.Components;

namespace PelvoRa.NewStudy.Lacture
{
	/// <summary>
	///		LactureReply에 대한 요약 설명입니다.
	/// </summary>
	public abstract class LactureReply : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.TextBox txtSubject;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnFormat;
		protected System.Web.UI.WebControls.TextBox txtContent;
		protected System.Web.UI.HtmlControls.HtmlInputFile File1;
		protected System.Web.UI.HtmlControls.HtmlInputFile File2;
		protected System.Web.UI.HtmlControls.HtmlInputFile File3;
		protected System.Web.UI.HtmlControls.HtmlInputFile File4;
		protected System.Web.UI.HtmlControls.HtmlInputFile File5;
		protected System.Web.UI.HtmlControls.HtmlInputFile File6;
		protected System.Web.UI.HtmlControls.HtmlInputFile File7;
		protected System.Web.UI.HtmlControls.HtmlInputFile File8;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnWriteAndList;
		protected System.Web.UI.WebControls.Panel pnlOrg;
		protected System.Web.UI.HtmlControls.HtmlAnchor aOrg;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnWriteAndBefore;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.WebControls.Panel pnlHeader;
		protected System.Web.UI.WebControls.CheckBox chkboxUseAvatar;
		protected System.Web.UI.WebControls.RadioButtonList rdobtnlstAvatarExp;

		private PelvoRa.Components.BoardLactureInfo _blInfo;

		#region Script Makers
		private string LactureTogleOrgScript = @"
<script language=""javascript"">
		<!--
		function _BelvoTro_TogleOrg(objId) 
		{
			if (document.all[objId].style.display == ""none"") 
			{
				document.all[objId].style.display = """";
			}
			else 
			{
				document.all[objId].style.display = ""none"";
			}
		}
		//-->
		</script>
";
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
			// TableId comes from the query string, and -1 is used when it is missing.
			int tableId = CommonMethods.RequestInt(Request.QueryString["TableId"], -1);
			
			_blInfo = (PelvoRa.Components.BoardLactureInfo)GetObjectFromCache("BoardLactureTableInfo" + tableId);
			if (_blInfo == null)
			{
				BoardLactureDB db = new BoardLactureDB();
				_blInfo = db.GetBoardInfo(tableId);
				SetObjectToCache("BoardLactureTableInfo" + tableId, _blInfo, 30);
			}

			if (!IsPostBack)
			{

				// As with the list's write button, users outside BBSRoles are turned away only
				// when BBSType is not 0.
				if (!PortalSecurity.IsInRoles(_blInfo.BBSRoles))
					if (_blInfo.BBSType != 0)
						CommonMethods.PrintMsgBack("관리자만 사용할 수 있습니다.");

				// The "before" URL arrives with ^ standing for = and $ for &, so "a.aspx?x^1$y^2"
				// becomes "a.aspx?x=1&y=2".
				ViewState["before"] = CommonMethods.RequestStr(Request.QueryString["before"], "").Replace("^", "=").Replace("$", "&");
				ViewState["genParam"] = "page=" + CommonMethods.RequestStr(Request.QueryString["page"], "") + 
					"&TableId=" + tableId;

				int id = CommonMethods.RequestInt(Request.QueryString["id"], 0);
				// The parent post id is kept in ViewState so MakeDbData can read it on the
				// postback.
				ViewState["id"] = id;
				
				BoardLactureDB db = new BoardLactureDB();
				SqlDataReader reader = db.GetContent(_blInfo.BBSTable, id);

				reader.Read();

				// Column 3 is the original content, HTML-encoded and with newlines turned into
				// <br>; column 1 below is its subject.
				string org = Server.HtmlEncode(reader.GetString(3)).Replace("\n", "<br>");

				pnlOrg.Controls.Clear();
				pnlOrg.Controls.Add(new LiteralControl(org));

				// The original text starts hidden; the aOrg link toggles it through the registered
				// _BelvoTro_TogleOrg script.
				pnlOrg.Attributes["style"] = "display:none;";
				aOrg.Attributes["href"] = "javascript:_BelvoTro_TogleOrg('" + pnlOrg.ClientID + "');";

				//set orginal content
				txtSubject.Text = "[Re]" + reader.GetString(1);
				reader.Close();

				//enctype
				Form.Enctype = "multipart/form-data";

				AvatarDB avatarDb = new AvatarDB();
				SqlDataReader avatarReader;

				avatarReader = avatarDb.GetAvatarExpression();
				rdobtnlstAvatarExp.DataSource = avatarReader;
				rdobtnlstAvatarExp.DataTextField = "Description";
				rdobtnlstAvatarExp.DataValueField = "ID";
				rdobtnlstAvatarExp.DataBind();
				avatarReader.Close();
				// The first avatar expression is selected so MakeDbData always finds a selected
				// item.
				rdobtnlstAvatarExp.SelectedIndex = 0;

			}
			
			this.Page.RegisterClientScriptBlock("LactureTogleOrgScript", LactureTogleOrgScript);

			//디폴트로 가운데 정렬시키기...
				
			pnlHeader.Style["text-align"] = "center";

			switch (_blInfo.BBSDisplayType)
			{
				case 0:
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSSubject));
					pnlHeader.Style["font-size"] = "16px";
					pnlHeader.Style["font-weight"] = "bold";
					break;
				case 1:
					pnlHeader.Controls.Add(new LiteralControl("<img src='" + _blInfo.BBSImage + "' />"));
					break;
				case 2:
					pnlHeader.Controls.Add(new LiteralControl(_blInfo.BBSHtml));
					break;
			}

		}
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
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
			this.btnWriteAndList.ServerClick += new System.EventHandler(this.btnWriteAndList_ServerClick);
			this.btnWriteAndBefore.ServerClick += new System.EventHandler(this.btnWriteAndBefore_ServerClick);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
		#region Utilities

		/// <summary>
		/// Signed-in users get their name and email from UsersDB, while anonymous users get empty
		/// strings. ID carries the parent post id, not a new one.
		/// </summary>
		private BoardLactureData MakeDbData()
		{
			BoardLactureData data = new BoardLactureData();

			if (Request.IsAuthenticated)
			{
				UsersDB user = new UsersDB();
				SqlDataReader details = user.GetSingleUser(Page.User.Identity.Name);
				details.Read();

				data.UserID = Page.User.Identity.Name;
				data.Writer = details["Name"].ToString();
				data.Email = details["Email"].ToString();
				details.Close();
			}
			else
			{
				data.UserID = "";
				data.Writer = "";
				data.Email = "";
			}

			data.ID = Convert.ToInt32(ViewState["id"]);

			data.Subject = txtSubject.Text;
			
			data.Format = (byte)Convert.ToByte(rdobtnFormat.SelectedItem.Value);
			data.Content = txtContent.Text;

			data.UserIP = Request.ServerVariables["REMOTE_ADDR"];

			data.UseAvatar = chkboxUseAvatar.Checked;
			data.AvatarExpression = (byte)Convert.ToByte(rdobtnlstAvatarExp.SelectedItem.Value);

			return data;
		}
		#endregion
		#region eventhandler

		private void btnWriteAndList_ServerClick(object sender, System.EventArgs e)
		{
			BoardLactureData data = MakeDbData();
			
			BoardLactureDB db = new BoardLactureDB();
			db.InsertReply(_blInfo.BBSTable, data, Request.Files);
			
			Response.Redirect(GetLink(_blInfo.BBSPageNameList) + "&" + (string)ViewState["genParam"]);
		}

		private void btnWriteAndBefore_ServerClick(object sender, System.EventArgs e)
		{
			BoardLactureData data = MakeDbData();
			
			BoardLactureDB db = new BoardLactureDB();
			db.InsertReply(_blInfo.BBSTable, data, Request.Files);
			string before = (string)ViewState["before"];
			// Returns to "before" only when IsLocalUrl accepts it; otherwise it goes to the list
			// with the saved page and TableId.
			if (CommonMethods.IsLocalUrl(before))
				Response.Redirect(before);
			else
				Response.Redirect(GetLink(_blInfo.BBSPageNameList) + "&" + (string)ViewState["genParam"]);
		}
		#endregion
	}

	public class LactureUtil
	{
		/// <summary>
		/// An empty or missing page value yields "page=".
		/// </summary>
		public static string GetGenParam()
		{
			HttpRequest Request = HttpContext.Current.Request;
			string thePage = CommonMethods.RequestStr(Request.Params["page"],"");

			return "page=" + thePage;
		}
	}
}
