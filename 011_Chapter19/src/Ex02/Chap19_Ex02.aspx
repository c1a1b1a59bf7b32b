<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter19.Ex02.Chap19_Ex02" %>
<html>
<head><title>Chap19_Ex02</title></head>
<body>
<form id="Form1" method="post" runat="server">
DropDownList<br><asp:DropDownList id="DropDownList1" runat="server"></asp:DropDownList><br>
ListBox<br><asp:ListBox id="ListBox1" runat="server"></asp:ListBox><br>
CheckBoxList<br><asp:CheckBoxList id="CheckBoxList1" runat="server"></asp:CheckBoxList><br>
RadioButtonList<br><asp:RadioButtonList id="RadioButtonList1" runat="server"></asp:RadioButtonList><br>
DataGrid<br><asp:DataGrid id="DataGrid1" runat="server"></asp:DataGrid><br>
DataList<br><asp:DataList id="DataList1" runat="server">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "id") %> : <%# DataBinder.Eval(Container.DataItem, "item") %></ItemTemplate>
</asp:DataList><br>
Repeater<br><asp:Repeater id="Repeater1" runat="server">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "id") %> - <%# DataBinder.Eval(Container.DataItem, "item") %><br></ItemTemplate>
</asp:Repeater><br>
HtmlSelect<br><select id="htmlSelect1" runat="server"></select>
</form>
</body>
</html>
