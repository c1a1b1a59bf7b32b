<%@ Control Language="C#" %>
<a href='<%# Eval("Link") %>'><b><%# Eval("Subject") %></b></a>
<%# (bool)Eval("IsNew") ? "<font color=\"red\">new</font>" : "" %>
- <%# Eval("Writer") %> (<%# Eval("RegDate") %>)<br>
<%# Eval("Content") %>
