using System;
using System.Collections;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using System.Security.Principal;
using System.Web;
using System.Web.Security;
using MyWebLibs.Utilities;

namespace PelvoRa
{
	/// <summary>
	/// 포탈의 시작: 요청마다 페이지 설정을 만들고, 로그인한 사용자에게 역할을 준다.
	/// </summary>
	public class Global : System.Web.HttpApplication
	{
		/// <summary>
		/// 요청된 페이지(pageid)의 PortalSettings를 Context.Items["PortalSettings"]에 넣는다.
		/// 핸들러와 팝업(bypass=true)과 페이지가 아닌 요청은 그대로 둔다.
		/// </summary>
		protected void Application_BeginRequest(Object sender, EventArgs e)
		{
			if (Request.QueryString["bypass"] == "true" || !Request.Path.ToLower().EndsWith(".aspx"))
				return;

			int pageId = CommonMethods.RequestInt(Request.QueryString["pageid"], 0);
			Context.Items["PortalSettings"] = new PortalSettings(pageId);
		}

		/// <summary>
		/// 로그인한 사용자의 역할을 portalroles 쿠키에서 읽어 주체(principal)에 넣는다.
		/// 쿠키가 없거나 다른 사용자의 것이면 DB에서 읽어 portalroles와 usersInfo(Name, UserDir) 쿠키를 쓴다.
		/// usersInfo의 값은 URL 인코딩되어 오가고, 요청 안에서는 풀린 값으로 읽힌다.
		/// 로그인한 사용자는 모두 "Users" 역할을 가진다.
		/// </summary>
		protected void Application_AuthenticateRequest(Object sender, EventArgs e)
		{
			if (!Request.IsAuthenticated)
				return;

			string userId = Context.User.Identity.Name;
			string roles = null;

			HttpCookie rolesCookie = Request.Cookies["portalroles"];
			if (rolesCookie != null && rolesCookie.Value != null && rolesCookie.Value != "")
			{
				FormsAuthenticationTicket ticket = FormsAuthentication.Decrypt(rolesCookie.Value);
				if (ticket != null && ticket.Name == userId && !ticket.Expired)
					roles = ticket.UserData;
			}

			HttpCookie infoCookie = Request.Cookies["usersInfo"];
			if (roles == null || infoCookie == null || infoCookie["Name"] == null)
				roles = ReadUser(userId);
			else
			{
				// 쿠키의 값은 URL 인코딩되어 오므로 읽는 곳을 위해 풀어 둔다.
				HttpCookie decoded = new HttpCookie("usersInfo");
				decoded["Name"] = HttpUtility.UrlDecode(infoCookie["Name"]);
				decoded["UserDir"] = HttpUtility.UrlDecode(infoCookie["UserDir"]);
				Request.Cookies.Set(decoded);
			}

			Context.User = new GenericPrincipal(Context.User.Identity, roles.Split(';'));
		}

		// 사용자의 역할과 정보를 DB에서 읽어 쿠키로 쓰고, 역할 목록을 돌려준다.
		private string ReadUser(string userId)
		{
			string roles = "Users";
			string name = "";
			string userDir = "";

			SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
			try
			{
				myConnection.Open();

				SqlCommand myCommand = new SqlCommand("PortalGetUserRoles", myConnection);
				myCommand.CommandType = CommandType.StoredProcedure;
				myCommand.Parameters.Add("@UserID", SqlDbType.VarChar, 12).Value = userId;
				SqlDataReader dr = myCommand.ExecuteReader();
				while (dr.Read())
					roles += ";" + (string)dr["RoleName"];
				dr.Close();
			}
			finally
			{
				myConnection.Close();
			}

			SqlDataReader user = new UsersDB().GetSingleUser(userId);
			if (user.Read())
			{
				name = user["Name"].ToString();
				userDir = user["UserDirectory"].ToString();
			}
			user.Close();

			FormsAuthenticationTicket ticket = new FormsAuthenticationTicket(1, userId, DateTime.Now,
				DateTime.Now.AddHours(1), false, roles);
			HttpCookie rolesCookie = new HttpCookie("portalroles", FormsAuthentication.Encrypt(ticket));
			rolesCookie.Path = "/";
			Response.Cookies.Set(rolesCookie);

			// 쿠키에는 URL 인코딩하여 쓰고 (헤더는 ASCII), 같은 요청에서도 읽을 수 있게 Request에는 그대로 넣는다.
			HttpCookie infoCookie = new HttpCookie("usersInfo");
			infoCookie["Name"] = HttpUtility.UrlEncode(name);
			infoCookie["UserDir"] = HttpUtility.UrlEncode(userDir);
			infoCookie.Path = "/";
			Response.Cookies.Set(infoCookie);

			HttpCookie requestCookie = new HttpCookie("usersInfo");
			requestCookie["Name"] = name;
			requestCookie["UserDir"] = userDir;
			Request.Cookies.Set(requestCookie);

			return roles;
		}
	}
}
