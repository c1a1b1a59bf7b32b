/*
 * Logs a user in. btnLogin_Click checks the ID and password with UsersDB.Login, and on a non-empty
 * result reads the user's name and directory, rebuilds the welcome image there, issues a
 * non-persistent forms cookie and redirects to ReturnUrl when IsLocalUrl accepts it, otherwise to
 * "/".
 */
namespace PelvoRa.Home
{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using Components;
	using MyWebLibs.Utilities;	
	using System.Web.Security;

	/// <summary>
	///		Login에 대한 요약 설명입니다.
	/// </summary>
	public abstract class Login : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.TextBox txtLoginID;
		protected System.Web.UI.WebControls.TextBox txtLoginPassword;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;		
		protected System.Web.UI.WebControls.Button btnLogin;

		/// <summary>
		/// Runs on postbacks too, so focus and data binding are redone every request.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			CommonMethods.SetFocus(txtLoginID);
			this.DataBind();
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다. 
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnLogin.Click += new System.EventHandler(this.btnLogin_Click);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		private void btnLogin_Click(object sender, System.EventArgs e)
		{
			if(!Page.IsValid)	
				CommonMethods.PrintMsgBack("ID와 비밀번호를 정확히 기록하셔야 합니다.");

			UsersDB users = new UsersDB();
			string strLoginName = users.Login(txtLoginID.Text, txtLoginPassword.Text);

			if (((object)strLoginName != null) && (strLoginName != ""))
			{
				System.Data.SqlClient.SqlDataReader myReader = users.GetSingleUser(txtLoginID.Text);
				myReader.Read();
				string strName = myReader["Name"].ToString();
				string strDirectory = myReader["UserDirectory"].ToString();
				myReader.Close();

				string strPath = MapPath("/User/UserDir/" + strDirectory + "/" + txtLoginID.Text);
				PortalUtil.MakeWelcomeImage(strName, strPath);
				FormsAuthentication.SetAuthCookie(txtLoginID.Text, false);
				// Each '$' in the accepted URL becomes '&', so /a?x=1$y=2 redirects to /a?x=1&y=2.
				string strUrl = Request.QueryString["ReturnUrl"];
				if (!CommonMethods.IsLocalUrl(strUrl))
					strUrl = "/";
				Response.Redirect(strUrl.Replace("$", "&"));
			}
			else
				CommonMethods.PrintMsgBack("입력하신 ID나 비밀번호가 맞지 안습니다.");
		}
	}
}
