<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter19.Ex03.Chap19_Ex03" %>
<html>
<head><title>Chap19_Ex03</title></head>
<body>
<form id="Form1" method="post" runat="server">
SqlDataReader <asp:DropDownList id="DropDownList1" runat="server" AutoPostBack="True"></asp:DropDownList><br>
ArrayList <asp:DropDownList id="DropDownList2" runat="server"></asp:DropDownList><br>
DataView <asp:DropDownList id="DropDownList3" runat="server"></asp:DropDownList><br>
DataSet <asp:DropDownList id="DropDownList4" runat="server"></asp:DropDownList><br>
DataTable <asp:DropDownList id="DropDownList5" runat="server"></asp:DropDownList>
</form>
</body>
</html>
