<%@ Control Language="C#" %>
<table>
<tr><td><%# Eval("author") %></td></tr>
<tr><td><%# Eval("price", "{0:0}") %></td></tr>
<tr><td><%# Eval("page") %></td></tr>
<tr><td><%# Eval("publishDate", "{0:yyyy-MM-dd}") %></td></tr>
</table>
