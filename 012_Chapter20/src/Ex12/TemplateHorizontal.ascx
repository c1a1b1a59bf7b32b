<%@ Control Language="C#" %>
<table><tr>
<td width="80"><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "author") %></td>
<td width="80"><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "price", "{0:0}") %></td>
<td width="80"><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "page") %></td>
<td width="80"><%# DataBinder.Eval(((DataGridItem)Container).DataItem, "publishDate", "{0:yyyy-MM-dd}") %></td>
</tr></table>
