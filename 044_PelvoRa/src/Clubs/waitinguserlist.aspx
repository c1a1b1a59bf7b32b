<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.WaitingUserList" %>
<html>
<head><title>가입 승인</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<h4>가입 승인을 기다리는 사람</h4>
<asp:DataGrid id="datgrdWaitingUsers" runat="server" AllowPaging="true" PageSize="10" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="UserID" HeaderText="ID" />
<asp:BoundColumn DataField="Name" HeaderText="이름" />
<asp:BoundColumn DataField="SelfIntroduction" HeaderText="자기 소개" />
<asp:BoundColumn DataField="JoinDate" HeaderText="신청일" DataFormatString="{0:yyyy-MM-dd}" />
<asp:TemplateColumn>
<ItemTemplate><asp:LinkButton id="lnkbtnAgree" runat="server" CommandName="Agree" CommandArgument='<%# DataBinder.Eval(Container.DataItem, "UserID") %>'>승인</asp:LinkButton></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
