<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.ClubUserDetail" %>
<html>
<head><title>회원 정보</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<h4><asp:Label id="lblName" runat="server" /> (<asp:Label id="lblUserId" runat="server" />)</h4>
<asp:DataList id="datlstUserOpenInfo" runat="server">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "infoSubject") %>: <%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "infoContent").ToString()) %></ItemTemplate>
</asp:DataList>
자기 소개<br>
<asp:TextBox id="txtSelfIntroduction" runat="server" TextMode="MultiLine" Rows="5" Columns="50" ReadOnly="true" />
</form>
</body>
</html>
