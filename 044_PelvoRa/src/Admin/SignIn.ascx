<%@ Control Language="C#" Inherits="PelvoRa.PortalModuleControl" %>
<%@ Import Namespace="System.Configuration" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="System.Data.SqlClient" %>
<%@ Import Namespace="System.Web.Security" %>
<script runat="server">
	// Stand-in for the sign-in path until issue 14 brings Home/Login.ascx in (then this file and its module row
	// in db/PelvoRa.sql go): checks the ID and password in Users, signs in and goes back to ReturnUrl
	// ('$' stands for '&'), as Home/Login does.
	private void btnLogin_Click(object sender, EventArgs e)
	{
		SqlConnection myConnection = new SqlConnection(ConfigurationSettings.AppSettings["connectionString"]);
		SqlCommand myCommand = new SqlCommand("select UserID from Users where UserID=@UserID and Password=@Password", myConnection);
		myCommand.Parameters.Add("@UserID", SqlDbType.VarChar, 12).Value = txtLoginID.Text;
		myCommand.Parameters.Add("@Password", SqlDbType.VarChar, 20).Value = txtLoginPassword.Text;
		myConnection.Open();
		object found = myCommand.ExecuteScalar();
		myConnection.Close();

		if (found == null)
		{
			lblMessage.Text = "입력하신 ID나 비밀번호가 맞지 안습니다.";
			return;
		}
		FormsAuthentication.SetAuthCookie(txtLoginID.Text, false);
		string strUrl = Request.QueryString["ReturnUrl"];
		if (strUrl == null)
			strUrl = "/";
		Response.Redirect(strUrl.Replace("$", "&"));
	}
</script>
ID <asp:TextBox id="txtLoginID" runat="server" MaxLength="12" />
비밀번호 <asp:TextBox id="txtLoginPassword" runat="server" TextMode="Password" MaxLength="20" />
<asp:Button id="btnLogin" runat="server" Text="로그인" OnClick="btnLogin_Click" />
<asp:Label id="lblMessage" runat="server" />
