<%@ Page Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Avatar.EditModules.AvatarAdminList" %>
<html>
<head>
<title>아바타 아이템 관리</title>
<meta http-equiv="Content-Type" content="text/html; charset=utf-8">
</head>
<body>
<form runat="server">
<asp:HyperLink id="hyplnkNewItem" runat="server" NavigateUrl="WriteItem.aspx">새 아이템</asp:HyperLink>
<asp:DataGrid id="datgrdAvatar" runat="server" AllowPaging="true" PageSize="10" AutoGenerateColumns="false" CellPadding="3" Width="100%">
<Columns>
<asp:BoundColumn DataField="ID" HeaderText="ID" ReadOnly="true" />
<asp:TemplateColumn HeaderText="아이템">
<ItemTemplate>
<asp:DataList id="datlstImage" runat="server" RepeatDirection="Horizontal">
<ItemTemplate><a href="<%# GetEditLink(Container) %>"><img src='<%# DataBinder.Eval(Container.DataItem, "ImageName") %>' border="0" alt='<%# DataBinder.Eval(Container.DataItem, "LayerNum") %>'></a></ItemTemplate>
</asp:DataList>
<%# DataBinder.Eval(Container.DataItem, "ItemName") %> (위치 <%# DataBinder.Eval(Container.DataItem, "PositionID") %>, 분류 <%# DataBinder.Eval(Container.DataItem, "CategoryID") %>, <%# DataBinder.Eval(Container.DataItem, "Cost") %>원)
<asp:LinkButton id="lnkbtnEdit" runat="server" CommandName="Edit">고치기</asp:LinkButton>
</ItemTemplate>
<EditItemTemplate>
이름 <asp:TextBox id="txtItemName" runat="server" MaxLength="50" />
가격 <asp:TextBox id="txtCost" runat="server" /><br>
위치 <asp:DropDownList id="drpdnlstPosition" runat="server" />
분류 <asp:DropDownList id="drpdnlstCategory" runat="server" /><br>
의존 위치 <asp:CheckBoxList id="chkboxlstDependPosition" runat="server" RepeatDirection="Horizontal" />
성별 <asp:RadioButtonList id="rdobtnlstSex" runat="server" RepeatDirection="Horizontal">
<asp:ListItem Value="0">공용</asp:ListItem><asp:ListItem Value="1">남</asp:ListItem><asp:ListItem Value="2">여</asp:ListItem>
</asp:RadioButtonList>
썸네일 <asp:TextBox id="txtThumbnailImage" runat="server" MaxLength="150" /> <input type="file" id="fileThumbnail" runat="server"><br>
<asp:CheckBox id="chkboxFrontUpdate" runat="server" Text="앞 이미지 바꾸기" /> <input type="file" id="fileFrontImage" runat="server">
<asp:RadioButtonList id="rdobtnlstFrontLayerPos" runat="server" RepeatDirection="Horizontal">
<asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
<asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem>
</asp:RadioButtonList>
<asp:CheckBox id="chkboxBackUpdate" runat="server" Text="뒤 이미지 바꾸기" /> <input type="file" id="fileBackImage" runat="server">
<asp:RadioButtonList id="rdobtnlstBackLayerPos" runat="server" RepeatDirection="Horizontal">
<asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem>
<asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem>
</asp:RadioButtonList>
<asp:LinkButton id="lnkbtnUpdate" runat="server" CommandName="Update">저장</asp:LinkButton>
<asp:LinkButton id="lnkbtnCancel" runat="server" CommandName="Cancel" CausesValidation="false">취소</asp:LinkButton>
</EditItemTemplate>
</asp:TemplateColumn>
<asp:ButtonColumn CommandName="Delete" Text="삭제" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
