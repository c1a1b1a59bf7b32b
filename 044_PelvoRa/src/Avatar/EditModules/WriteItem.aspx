<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Avatar.EditModules.WriteItem" %>
<html>
<head>
<title>아바타 아이템 추가</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form runat="server">
<table border="0" cellspacing="0" cellpadding="3">
<tr><td>이름</td><td><asp:TextBox id="txtItemName" runat="server" MaxLength="50" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtItemName" ErrorMessage="이름을 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>위치</td><td><asp:DropDownList id="drpdnlstPosition" runat="server" /></td></tr>
<tr><td>의존 위치</td><td><asp:CheckBoxList id="chkboxlstDependPosition" runat="server" RepeatDirection="Horizontal" /></td></tr>
<tr><td>분류</td><td><asp:DropDownList id="drpdnlstCategory" runat="server" /></td></tr>
<tr><td>가격</td><td><asp:TextBox id="txtCost" runat="server" />
<asp:RegularExpressionValidator id="RegularExpressionValidator1" runat="server" ControlToValidate="txtCost" ValidationExpression="\d+" ErrorMessage="가격은 숫자로 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>썸네일</td><td><asp:TextBox id="txtThumbnailImage" runat="server" MaxLength="150" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtThumbnailImage" ErrorMessage="썸네일 이미지를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>성별</td><td><asp:RadioButtonList id="rdobtnlstSex" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0">공용</asp:ListItem><asp:ListItem Value="1">남</asp:ListItem><asp:ListItem Value="2">여</asp:ListItem>
</asp:RadioButtonList>
<asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="rdobtnlstSex" ErrorMessage="성별을 고르세요." Display="Dynamic" /></td></tr>
<tr><td>앞 이미지</td><td><input type="file" id="fileFrontImage" runat="server">
<asp:RequiredFieldValidator id="RequiredFieldValidator4" runat="server" ControlToValidate="fileFrontImage" ErrorMessage="앞 이미지를 고르세요." Display="Dynamic" />
<asp:RadioButtonList id="rdobtnlstFrontLayerPos" runat="server" RepeatDirection="Horizontal">
<asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
<asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem>
</asp:RadioButtonList>
<asp:RequiredFieldValidator id="RequiredFieldValidator5" runat="server" ControlToValidate="rdobtnlstFrontLayerPos" ErrorMessage="앞 이미지의 층을 고르세요." Display="Dynamic" /></td></tr>
<tr><td><asp:CheckBox id="chkboxBackImage" runat="server" Text="뒤 이미지" /></td><td><input type="file" id="fileBackImage" runat="server">
<asp:RadioButtonList id="rdobtnlstBackLayerPos" runat="server" RepeatDirection="Horizontal">
<asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
<asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem>
</asp:RadioButtonList></td></tr>
</table>
<asp:LinkButton id="lnkbtnUpdate" runat="server">추가</asp:LinkButton>
</form>
</body>
</html>
