/*
 * Shows either a sign-in form or a signed-in panel, depending on whether the request is
 * authenticated. Page_Load records that state, and the PreRender handler uses it to toggle the two
 * placeholders and to build the user directory path that DataBind exposes to the markup. The login
 * click checks the credentials with UsersDB, reads the user's name and directory, creates a
 * welcome image in that directory, then performs the forms-authentication redirect. The logout
 * click signs out, expires the role and user-info cookies, and reloads the same URL.
 */
namespace PelvoRa.Home
{
	using System;
	using System.Data.SqlClient;
	using System.Web;
	using System.Web.SessionState;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Web.Security;

	using MyWebLibs.Utilities;
	using MyWebLibs.ServerControls;
	using PelvoRa.Components;

	/// <summary>
	///		Login_Box에 대한 요약 설명입니다.
	/// </summary>
	public abstract class LoginBox : PortalModuleControlEx
	{
		protected PlaceHolder NotLoginedHolder;
		
		protected PlaceHolder LoginedHolder;

		protected RollOverImageButton rolingbtnLogin;
		
		protected HtmlInputText txtLoginID1;
		
		protected HtmlInputText txtLoginPassword1;
		
		protected RollOverImageButton rolingbtnLogout;

		protected HtmlInputText txtLoginID2;
		
		protected HtmlInputText txtLoginPassword2;
		
		protected RequiredFieldValidator RequiredFieldValidator1;
		
		protected RequiredFieldValidator RequiredFieldValidator2;
		
		protected MyValidationSummry MyValidationSummry1;
		
		protected RollOverImageButton RollOverImageButton1;
		
		protected RollOverHyperLink rolhypJoining;

		protected string _userDir = string.Empty;
		
		/// <summary>
		/// Set in Page_Load from the incoming request and read later in LoginBox_PreRender to
		/// choose which placeholder is shown.
		/// </summary>
		private bool _isAuthenticated;

		private void Page_Load(object sender, System.EventArgs e)
		{
			_isAuthenticated = Request.IsAuthenticated;
		}

		protected override void OnInit(EventArgs e)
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
			this.rolingbtnLogin.Click += new ImageClickEventHandler(rolingbtnLogin_Click);
			this.rolingbtnLogout.Click += new ImageClickEventHandler(rolingbtnLogout_Click);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new EventHandler(LoginBox_PreRender);
		}

		private void rolingbtnLogin_Click(object sender, ImageClickEventArgs e)
		{
			if(!Page.IsValid)
				CommonMethods.PrintMsgBack("ID와 비밀번호를 정확히 기록하셔야 합니다.");
            
			UsersDB db = new UsersDB();
			string roles = db.Login(txtLoginID1.Value, txtLoginPassword1.Value);
			// A null or empty role string means the ID and password did not match.
			if((roles != null)&&(roles != String.Empty))
			{
				SqlDataReader reader = db.GetSingleUser(txtLoginID1.Value);
				reader.Read();
				string name = reader["Name"].ToString();
				string userDirName = reader["UserDirectory"].ToString();
				reader.Close();
				// For example, directory a1 and ID kim map the virtual path /User/UserDir/a1/kim
				// to the physical folder where MakeWelcomeImage writes.
				userDirName = MapPath("/User/UserDir/" + userDirName + "/" + txtLoginID1.Value);
				PortalUtil.MakeWelcomeImage(name, userDirName);
				FormsAuthentication.RedirectFromLoginPage(txtLoginID1.Value,false);
			}

			else
				CommonMethods.PrintMsgBack("입력하신 ID나 비밀번호가 맞지 안습니다.");
		}

		private void rolingbtnLogout_Click(object sender, ImageClickEventArgs e)
		{
			FormsAuthentication.SignOut();
			// 로그인 쿠키도 비운다.
			Response.Cookies["portalroles"].Value = null;
			// Giving the cookies an expiry in the past makes the browser drop them, and Path "/"
			// targets the copies scoped to the whole site.
			Response.Cookies["portalroles"].Expires = new DateTime(2000, 1, 1);
			Response.Cookies["portalroles"].Path = "/";
			Response.Cookies["usersInfo"].Value = "";
			Response.Cookies["usersInfo"].Expires = new DateTime(2000, 1, 1);
			Response.Cookies["usersInfo"].Path = "/";

			// Reloading the same URL starts a new request without the authentication cookie, so
			// the box renders its sign-in form.
			Response.Redirect (Request.RawUrl);
		}

		private void LoginBox_PreRender(object sender, EventArgs e)
		{
			NotLoginedHolder.Visible = !_isAuthenticated;
			LoginedHolder.Visible = _isAuthenticated;
			// The signed-in branch expects a usersInfo cookie with a UserDir key, and _userDir
			// must be set before DataBind evaluates the binding expressions.
			if(!_isAuthenticated)
				CommonMethods.SetFocus(txtLoginID1);
			else
				_userDir = "/User/UserDir/" + Request.Cookies["usersInfo"]["UserDir"] + "/" + this.Page.User.Identity.Name;

			DataBind();
		}
	}
}
