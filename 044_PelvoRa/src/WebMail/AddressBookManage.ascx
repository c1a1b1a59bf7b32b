<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.WebMail.AddressBookManage" %>
<h4>주소록</h4>
<asp:DropDownList id="drpdnlstSortMethod" runat="server" AutoPostBack="true">
	<asp:ListItem Value="Name">이름 순</asp:ListItem>
	<asp:ListItem Value="Email">메일 주소 순</asp:ListItem>
	<asp:ListItem Value="FriendUserID">아이디 순</asp:ListItem>
</asp:DropDownList>
<asp:RadioButtonList id="rdobtnlstSelectAction" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
	<asp:ListItem Value="0" Selected="true">선택하면 고치기</asp:ListItem>
	<asp:ListItem Value="1">선택하면 지우기</asp:ListItem>
</asp:RadioButtonList>
<asp:DataGrid id="datgrdAddressBook" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" PageSize="10" Width="100%">
<PagerStyle Mode="NumericPages" />
<Columns>
<asp:BoundColumn DataField="ID" ReadOnly="true" Visible="false" />
<asp:ButtonColumn CommandName="Select" Text="선택" />
<asp:TemplateColumn HeaderText="이름">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Name") %></ItemTemplate>
<EditItemTemplate>
	이름 <asp:TextBox id="txtSelName" runat="server" MaxLength="20" /><br />
	메일 <asp:TextBox id="txtSelEmail" runat="server" MaxLength="100" /><br />
	전화 <asp:TextBox id="txtSelPhone" runat="server" MaxLength="20" /><br />
	아이디 <asp:TextBox id="txtSelFriendUserID" runat="server" MaxLength="12" /><br />
	<asp:LinkButton id="lnkbtnUpdate" runat="server" CommandName="Update">저장</asp:LinkButton>
	<asp:LinkButton id="lnkbtnCancel" runat="server" CommandName="Cancel">취소</asp:LinkButton>
</EditItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="FriendUserID" HeaderText="아이디" ReadOnly="true" />
<asp:HyperLinkColumn DataNavigateUrlField="EmailLink" DataTextField="Email" HeaderText="메일" />
<asp:BoundColumn DataField="Phone" HeaderText="전화" ReadOnly="true" />
</Columns>
</asp:DataGrid>
<table border="0" cellspacing="0" cellpadding="3">
<tr><td>이름</td><td><asp:TextBox id="txtName" runat="server" MaxLength="20" /></td></tr>
<tr><td>메일</td><td><asp:TextBox id="txtEmail" runat="server" MaxLength="100" /></td></tr>
<tr><td>전화</td><td><asp:TextBox id="txtPhone" runat="server" MaxLength="20" /></td></tr>
<tr><td>아이디</td><td><asp:TextBox id="txtFriendUserID" runat="server" MaxLength="12" /></td></tr>
</table>
<asp:Button id="btnAddAddress" runat="server" Text="추가" />
