<%@ Page Language="C#" AutoEventWireup="false" Inherits="Chapter18.Ex07.Chap18_Ex07" %>
<html>
<head><title>Chap18_Ex07</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:DataGrid id="DataGrid1" runat="server">
<Columns><asp:ButtonColumn Text="선택" CommandName="Select"></asp:ButtonColumn></Columns>
</asp:DataGrid><br>
<asp:DataGrid id="DataGrid2" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:EditCommandColumn EditText="편집" UpdateText="저장" CancelText="취소"></asp:EditCommandColumn>
<asp:ButtonColumn Text="삭제" CommandName="Delete"></asp:ButtonColumn>
<asp:BoundColumn DataField="id" HeaderText="id" ReadOnly="True"></asp:BoundColumn>
<asp:BoundColumn DataField="parentId" HeaderText="parentId"></asp:BoundColumn>
<asp:BoundColumn DataField="stringValue" HeaderText="stringValue"></asp:BoundColumn>
</Columns>
</asp:DataGrid><br>
<asp:TextBox id="txtNewValue" runat="server"></asp:TextBox>
<asp:Button id="btnInsert" runat="server" Text="추가"></asp:Button>
</form>
</body>
</html>
