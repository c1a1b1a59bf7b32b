<%@ Page Language="C#" %>
<script runat="server">
	// Forms login for the users in web.config's credentials (stands in for the server's own sign-in).
	void Login_Click(object sender, EventArgs e)
	{
		if (FormsAuthentication.Authenticate(UserName.Text, Password.Text))
			FormsAuthentication.RedirectFromLoginPage(UserName.Text, false);
		else
			Message.Text = "아이디 또는 비밀번호가 틀립니다.";
	}
</script>
<html>
<body>
<form runat="server">
아이디 <asp:TextBox id="UserName" runat="server" />
비밀번호 <asp:TextBox id="Password" TextMode="Password" runat="server" />
<asp:Button id="Login" runat="server" Text="로그인" OnClick="Login_Click" />
<asp:Label id="Message" runat="server" />
</form>
</body>
</html>
