<%@ Control Language="C#" %>
<table><tr><td>저자</td></tr><tr><td>가격</td></tr><tr><td>쪽수</td></tr><tr><td>출판일</td></tr></table>
