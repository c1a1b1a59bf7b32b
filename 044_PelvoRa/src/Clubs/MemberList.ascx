<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.MemberList" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<script type="text/javascript" src="/Clubs/Clubs.js"></script>
<mwl:PagerSkinGrid id="pagerskngrdMemberList" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="UserID" HeaderText="ID" />
<asp:BoundColumn DataField="Name" HeaderText="이름" />
<asp:BoundColumn DataField="JoinDate" HeaderText="가입일" DataFormatString="{0:yyyy-MM-dd}" />
<asp:BoundColumn DataField="VisitedCount" HeaderText="방문" />
<asp:TemplateColumn>
<ItemTemplate><a href='javascript:OpenClubPage("ClubUserDetail.aspx", <%# MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["clubId"], -1) %>, "<%# DataBinder.Eval(Container.DataItem, "UserID") %>")'>보기</a>
<a href='javascript:OpenClubPage("GoAwayMember.aspx", <%# MyWebLibs.Utilities.CommonMethods.RequestInt(Request.Params["clubId"], -1) %>, "<%# DataBinder.Eval(Container.DataItem, "UserID") %>")'>강제 탈퇴</a></ItemTemplate>
</asp:TemplateColumn>
</Columns>
</mwl:PagerSkinGrid>
