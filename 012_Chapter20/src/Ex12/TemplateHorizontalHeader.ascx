<%@ Control Language="C#" %>
<table><tr><td width="80">저자</td><td width="80">가격</td><td width="80">쪽수</td><td width="80">출판일</td></tr></table>
