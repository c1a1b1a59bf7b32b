<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.ClubsMain" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<script type="text/javascript" src="/Clubs/Clubs.js"></script>
<asp:HyperLink id="hyplnkEnter" runat="server" NavigateUrl='<%# GetLink("클럽만들기") %>'>클럽 만들기</asp:HyperLink>
<div>
<asp:RadioButtonList id="rdobtnlstSearchMethod" runat="server" RepeatDirection="Horizontal" RepeatLayout="Flow">
<asp:ListItem Value="0" Selected="True">클럽명</asp:ListItem>
<asp:ListItem Value="1">클럽소개</asp:ListItem>
<asp:ListItem Value="2">시삽ID</asp:ListItem>
</asp:RadioButtonList>
<asp:TextBox id="txtSearch" runat="server" MaxLength="50" />
<asp:Button id="btnSearch" runat="server" Text="찾기" />
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtSearch" ErrorMessage="찾을 말을 넣으세요." Display="None" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="rdobtnlstSearchMethod" ErrorMessage="찾을 곳을 고르세요." Display="None" />
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
</div>
<asp:PlaceHolder id="PlaceHolder1" runat="server">
<h4>새로 생긴 클럽</h4>
<asp:DataList id="datlstNewClubs" runat="server">
<ItemTemplate><a id="hacClubLnk" runat="server"><%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Subject")) %></a>
(<%# DataBinder.Eval(Container.DataItem, "ClassName") %>, <%# _publicTypeName[(byte)DataBinder.Eval(Container.DataItem, "PublicType")] %>, 회원 <%# DataBinder.Eval(Container.DataItem, "MemberCount") %>명)
<a id="hacJoin" runat="server">가입</a></ItemTemplate>
</asp:DataList>
<h4>회원이 많은 클럽</h4>
<asp:DataList id="datlstBestClubs" runat="server">
<ItemTemplate><a id="hacClubLnk" runat="server"><%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Subject")) %></a>
(<%# DataBinder.Eval(Container.DataItem, "ClassName") %>, <%# _publicTypeName[(byte)DataBinder.Eval(Container.DataItem, "PublicType")] %>, 회원 <%# DataBinder.Eval(Container.DataItem, "MemberCount") %>명)
<a id="hacJoin" runat="server">가입</a></ItemTemplate>
</asp:DataList>
</asp:PlaceHolder>
<asp:PlaceHolder id="Placeholder2" runat="server" Visible="false">
<h4>찾은 클럽: <asp:Label id="lblSearchCondition" runat="server" /></h4>
<mwl:PagerSkinGrid id="pgrskngrdClubList" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="ID" HeaderText="번호" />
<asp:TemplateColumn HeaderText="클럽">
<ItemTemplate><a id="hacClubLnk" runat="server"><%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Subject")) %></a>
<input type="button" id="btnJoin" runat="server" value="가입" /></ItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="ClassName" HeaderText="분류" />
<asp:BoundColumn DataField="SysopID" HeaderText="시삽" />
<asp:BoundColumn DataField="MemberCount" HeaderText="회원수" />
</Columns>
</mwl:PagerSkinGrid>
</asp:PlaceHolder>
