<%@ Control Language="C#" AutoEventWireup="false" Inherits="PelvoRa.Home.Joining" %>
<%@ Register TagPrefix="mwl" Namespace="MyWebLibs.ServerControls" Assembly="MyWebLibs" %>
<div id="joiningWebService" style="behavior:url(webservice.htc)"></div>
<asp:Image id="imgTitleImage" runat="server" AlternateText="회원 정보" /><br>
<table border="0" cellspacing="0" cellpadding="3">
<tr><td>ID</td><td><asp:TextBox id="txtUserID" runat="server" MaxLength="12" />
<input type="button" id="btnUserIDDupCheck" runat="server" value="ID 검사" />
<span id="marqeeIdCheckWaitMag" style="display:none">검사 중...</span>
<asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtUserID" ErrorMessage="ID를 입력하세요." Display="Dynamic" />
<asp:RegularExpressionValidator id="RegularExpressionValidator2" runat="server" ControlToValidate="txtUserID" ValidationExpression="[A-Za-z0-9]{4,12}" ErrorMessage="ID는 영문과 숫자 4~12자입니다." Display="Dynamic" />
<asp:CompareValidator id="CompareValidatorUserID" runat="server" ControlToValidate="txtUserID" Operator="NotEqual" ErrorMessage="이미 사용중인 ID 입니다." Display="Dynamic" /></td></tr>
<tr><td>이름</td><td><asp:TextBox id="txtName" runat="server" MaxLength="20" />
<asp:RequiredFieldValidator id="RequiredFieldValidator2" runat="server" ControlToValidate="txtName" ErrorMessage="이름을 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>비밀번호</td><td><asp:TextBox id="txtPassword" runat="server" TextMode="Password" MaxLength="20" />
<asp:RequiredFieldValidator id="RequiredFieldValidator3" runat="server" ControlToValidate="txtPassword" ErrorMessage="비밀번호를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>비밀번호 확인</td><td><asp:TextBox id="txtPasswordConfirm" runat="server" TextMode="Password" MaxLength="20" />
<asp:RequiredFieldValidator id="RequiredFieldValidator4" runat="server" ControlToValidate="txtPasswordConfirm" ErrorMessage="비밀번호 확인을 입력하세요." Display="Dynamic" />
<asp:CompareValidator id="CompareValidator1" runat="server" ControlToValidate="txtPasswordConfirm" ControlToCompare="txtPassword" ErrorMessage="비밀번호가 서로 다릅니다." Display="Dynamic" /></td></tr>
<tr><td>이메일</td><td><asp:TextBox id="txtEmail" runat="server" MaxLength="100" />
<asp:RequiredFieldValidator id="Requiredfieldvalidator5" runat="server" ControlToValidate="txtEmail" ErrorMessage="이메일을 입력하세요." Display="Dynamic" />
<asp:RegularExpressionValidator id="RegularExpressionValidator1" runat="server" ControlToValidate="txtEmail" ValidationExpression="[\w.-]+@[\w-]+(\.[\w-]+)+" ErrorMessage="이메일 형식이 아닙니다." Display="Dynamic" /></td></tr>
<tr><td>주민번호</td><td><asp:TextBox id="txtJoomin1" runat="server" MaxLength="6" Columns="6" /> - <asp:TextBox id="txtJoomin2" runat="server" MaxLength="7" Columns="7" />
<asp:RequiredFieldValidator id="RequiredFieldValidator7" runat="server" ControlToValidate="txtJoomin1" ErrorMessage="주민번호 앞자리를 입력하세요." Display="Dynamic" />
<asp:RequiredFieldValidator id="RequiredFieldValidator8" runat="server" ControlToValidate="txtJoomin2" ErrorMessage="주민번호 뒷자리를 입력하세요." Display="Dynamic" />
<asp:CustomValidator id="CustomValidator2" runat="server" ClientValidationFunction="_joiningCheckJoomin" ErrorMessage="주민번호가 올바르지 않습니다." Display="Dynamic" /></td></tr>
<tr><td>생일</td><td><asp:DropDownList id="drpdnlstYear" runat="server" />년
<asp:DropDownList id="drpdnlstMonth" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList>월
<asp:DropDownList id="drpdnlstDay" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList>일</td></tr>
<tr><td>전화번호</td><td><asp:TextBox id="txtPhone" runat="server" MaxLength="20" />
<asp:RequiredFieldValidator id="RequiredFieldValidator9" runat="server" ControlToValidate="txtPhone" ErrorMessage="전화번호를 입력하세요." Display="Dynamic" /></td></tr>
<tr><td>주소 찾기</td><td>동 이름 <input type="text" id="txtInputDong" size="10">
<input type="button" value="찾기" onclick="_CallIZipAddrs(document.getElementById('txtInputDong').value)"></td></tr>
<tr id="searchedAddrsTR" style="display:none"><td></td><td><span id="marqeeWaitMag" style="display:none">찾는 중...</span>
<select id="selSearchedAddrs" style="display:none" onchange="_selectSearchedAddrs()"></select></td></tr>
<tr><td>우편번호</td><td><asp:TextBox id="txtZip1" runat="server" MaxLength="3" Columns="3" /> - <asp:TextBox id="txtZip2" runat="server" MaxLength="3" Columns="3" /></td></tr>
<tr><td>주소</td><td><asp:TextBox id="txtAddress1" runat="server" MaxLength="100" Columns="40" /></td></tr>
<tr><td>나머지 주소</td><td><asp:TextBox id="txtAddress2" runat="server" MaxLength="100" Columns="40" /></td></tr>
<tr><td colspan="2"><asp:Button id="btnSubmit" runat="server" Text="확인" /></td></tr>
</table>
<mwl:MyValidationSummry id="MyValidationSummry1" runat="server" />
