<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.Admin.ProductOptManage" %>
<html>
<head><title>옵션 관리</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form runat="server">
<h4>옵션 관리</h4>
<asp:DropDownList id="drpdnlstSelectOption" runat="server" AutoPostBack="true" />
<asp:DataGrid id="datgrdOptionDef" runat="server" AutoGenerateColumns="false" CellPadding="3">
<Columns>
<asp:BoundColumn DataField="ID" HeaderText="번호" ReadOnly="true" />
<asp:TemplateColumn HeaderText="옵션">
<ItemTemplate><%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem, "Text").ToString()) %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="txtSelText" runat="server" MaxLength="150" /> 값 <asp:TextBox id="txtSelValue" runat="server" Columns="5" />
<asp:LinkButton runat="server" CommandName="Update" Text="저장" /> <asp:LinkButton runat="server" CommandName="Cancel" Text="취소" /> <asp:LinkButton runat="server" CommandName="Delete" Text="삭제" /></EditItemTemplate>
</asp:TemplateColumn>
<asp:ButtonColumn CommandName="Select" Text="선택" />
</Columns>
</asp:DataGrid>
<asp:Button id="btnUp" runat="server" Text="위로" Enabled="false" /> <asp:Button id="btnDown" runat="server" Text="아래로" Enabled="false" /><br>
<asp:TextBox id="txtText" runat="server" MaxLength="150" /> <asp:Button id="btnAddOption" runat="server" Text="추가" Enabled="false" />
</form>
</body>
</html>
