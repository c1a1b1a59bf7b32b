<%@ Control Language="C#" %>
<table><tr>
<td width="80"><%# Eval("author") %></td>
<td width="80"><%# Eval("price", "{0:0}") %></td>
<td width="80"><%# Eval("page") %></td>
<td width="80"><%# Eval("publishDate", "{0:yyyy-MM-dd}") %></td>
</tr></table>
