<%@ Control Language="C#" %>
<table>
<tr><td><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "author") %></td></tr>
<tr><td><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "price", "{0:0}") %></td></tr>
<tr><td><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "page") %></td></tr>
<tr><td><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "publishDate", "{0:yyyy-MM-dd}") %></td></tr>
</table>
