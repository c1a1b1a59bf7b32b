<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Clubs.ClubClassList" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<script type="text/javascript" src="/Clubs/Clubs.js"></script>
<h4><asp:Label id="lblClassCategory" runat="server" /></h4>
<mwl:PagerSkinGrid id="pgrskngrdClubList" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="ID" HeaderText="번호" />
<asp:TemplateColumn HeaderText="클럽">
<ItemTemplate><a id="hacClubLnk" runat="server"><%# HttpUtility.HtmlEncode((string)DataBinder.Eval(Container.DataItem, "Subject")) %></a>
(<%# _publicTypeName[(byte)DataBinder.Eval(Container.DataItem, "PublicType")] %>)
<input type="button" id="btnJoin" runat="server" value="가입" /></ItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="SysopID" HeaderText="시삽" />
<asp:BoundColumn DataField="MemberCount" HeaderText="회원수" />
<asp:BoundColumn DataField="CreatedDate" HeaderText="개설일" DataFormatString="{0:yyyy-MM-dd}" />
</Columns>
</mwl:PagerSkinGrid>
