<%@ Control Language="C#" %>
<a href='<%# Eval("Link") %>'><%# Eval("Subject") %></a>
<%# (bool)Eval("IsNew") ? "<font color=\"red\">new</font>" : "" %>
