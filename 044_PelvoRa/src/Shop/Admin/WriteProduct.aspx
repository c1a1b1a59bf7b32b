<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Shop.Admin.WriteProduct" %>
<html>
<head><title>새 제품</title><meta http-equiv="Content-Type" content="text/html; charset=utf-8"></head>
<body>
<form enctype="multipart/form-data" runat="server">
<h4>새 제품</h4>
이름 <asp:TextBox id="txtName" runat="server" MaxLength="40" /><br>
가격 <asp:TextBox id="txtPrice" runat="server" Columns="10" />원 할인율 <asp:TextBox id="txtDCPercent" runat="server" Columns="3" Text="0" />% <asp:CheckBox id="chkboxAbsence" runat="server" Text="품절" /><br>
무게 <asp:TextBox id="txtWeight" runat="server" Columns="5" /> 보석 <asp:TextBox id="txtStone" runat="server" MaxLength="50" /> 브랜드 <asp:DropDownList id="drpdnlstBrand" runat="server" /><br>
설명<br><asp:TextBox id="txtDescription" runat="server" TextMode="MultiLine" Rows="4" Columns="50" /><br>
이미지(JPEG) 작은 <input type="file" id="fileImageS" runat="server"> 중간 <input type="file" id="fileImageM" runat="server"> 큰 <input type="file" id="fileImageL" runat="server"><br>
<asp:Button id="btnWrite" runat="server" Text="등록" />
</form>
</body>
</html>
