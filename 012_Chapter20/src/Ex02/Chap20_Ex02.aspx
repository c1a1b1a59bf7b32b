<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter20.Ex02.Chap20_Ex02" %>
<html>
<head><title>Chap20_Ex02</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="DataGrid1" runat="server" DataKeyField="id" AutoGenerateColumns="False">
<Columns>
<asp:EditCommandColumn EditText="편집" UpdateText="저장" CancelText="취소"></asp:EditCommandColumn>
<asp:ButtonColumn Text="삭제" CommandName="Delete"></asp:ButtonColumn>
<asp:ButtonColumn Text="선택" CommandName="Select"></asp:ButtonColumn>
<asp:BoundColumn DataField="title" HeaderText="제목"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="정보">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "author") %>, <%# DataBinder.Eval(Container.DataItem, "price", "{0:0}") %>원, <%# DataBinder.Eval(Container.DataItem, "page") %>쪽, <%# DataBinder.Eval(Container.DataItem, "publishDate", "{0:yyyy-MM-dd}") %><br><%# DataBinder.Eval(Container.DataItem, "description") %></ItemTemplate>
<EditItemTemplate>
저자 <asp:TextBox id="txtAuthor" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "author") %>'></asp:TextBox><br>
가격 <asp:TextBox id="txtPrice" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "price", "{0:0}") %>'></asp:TextBox><br>
쪽수 <asp:TextBox id="txtPage" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "page") %>'></asp:TextBox><br>
출판일 <asp:Calendar id="calPublishDate" runat="server" SelectedDate='<%# DataBinder.Eval(Container.DataItem, "publishDate") %>' VisibleDate='<%# DataBinder.Eval(Container.DataItem, "publishDate") %>'></asp:Calendar>
설명 <asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" Text='<%# DataBinder.Eval(Container.DataItem, "description") %>'></asp:TextBox>
</EditItemTemplate>
</asp:TemplateColumn>
<asp:ButtonColumn Text="Any" CommandName="UserDefine"></asp:ButtonColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
