/*
 * Serves both signup and profile editing from one form. An anonymous visitor gets an empty form
 * and a new account, while an authenticated user gets the form prefilled from UsersDB and saves
 * changes through JoiningDB.ModifyUserInfo. Page_Load fills two client script templates with
 * control ClientIDs, wiring the ID duplicate check and address search to a web service and the
 * birthday dropdowns to the Joomin box. On submit, CustomValidator2 runs CheckJoominNum;
 * btnSubmit_Click then checks the date, places new users in a bucket directory, saves, builds a
 * welcome image and redirects.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Collections;
using MyWebLibs.Utilities;
using System.Data.SqlTypes;

namespace PelvoRa.Home
{
	/// <summary>
	///		Joining에 대한 요약 설명입니다.
	/// </summary>
	public abstract class Joining : PortalModuleControlEx
	{
		protected System.Web.UI.WebControls.TextBox txtPassword;
		protected System.Web.UI.WebControls.TextBox txtPasswordConfirm;
		protected System.Web.UI.WebControls.TextBox txtEmail;
		protected System.Web.UI.WebControls.TextBox txtJoomin1;
		protected System.Web.UI.WebControls.TextBox txtJoomin2;
		protected System.Web.UI.WebControls.DropDownList drpdnlstYear;
		protected System.Web.UI.WebControls.DropDownList drpdnlstDay;
		protected System.Web.UI.WebControls.DropDownList drpdnlstMonth;
		protected System.Web.UI.WebControls.TextBox txtZip1;
		protected System.Web.UI.WebControls.TextBox txtZip2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator1;
		protected System.Web.UI.WebControls.RegularExpressionValidator RegularExpressionValidator1;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator3;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator4;
		protected System.Web.UI.WebControls.CompareValidator CompareValidator1;
		protected System.Web.UI.WebControls.RegularExpressionValidator RegularExpressionValidator2;
		protected System.Web.UI.WebControls.CustomValidator CustomValidator2;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator7;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator8;
		protected System.Web.UI.WebControls.RequiredFieldValidator RequiredFieldValidator9;
		protected System.Web.UI.WebControls.TextBox txtPhone;
		protected System.Web.UI.WebControls.TextBox txtName;
		protected System.Web.UI.HtmlControls.HtmlInputButton btnUserIDDupCheck;
		protected System.Web.UI.WebControls.Button btnSubmit;
		protected System.Web.UI.WebControls.TextBox txtUserID;
		/// <summary>
		/// The client handler _UserIDCheckResults sets this validator's valuetocompare to the
		/// checked ID when that ID is taken, and to an empty string when it is free.
		/// </summary>
		protected System.Web.UI.WebControls.CompareValidator CompareValidatorUserID;
		protected System.Web.UI.WebControls.TextBox txtAddress1;
		protected System.Web.UI.WebControls.TextBox txtAddress2;
		protected System.Web.UI.WebControls.RequiredFieldValidator Requiredfieldvalidator5;
		protected MyWebLibs.ServerControls.MyValidationSummry MyValidationSummry1;
		protected System.Web.UI.WebControls.Image imgTitleImage;
	
	
		/// <summary>
		/// Runs on every request, so the script blocks are rebuilt each time; only the year list
		/// and the profile prefill wait for the first, non-postback request.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// _joiningWebServiceInit calls joiningWebService.useService on page load, which has to
			// happen before any callService call in the script can use JoiningService.
			CommonMethods.RegisterOnloadFunction(this.Page, "_joiningWebServiceInit()");
			((HtmlControl)btnUserIDDupCheck).Attributes["onclick"] = "_CallIDDupCheck(document.getElementById('" + txtUserID.ClientID + "').value)";

			// The array order must match the placeholder numbers: {0} CompareValidatorUserID, {1}
			// txtUserID, {2} txtAddress1, {3} txtZip1, {4} txtZip2, {5} txtAddress2.
			this.joiningWebServiceBehaviorScript = string.Format(joiningWebServiceBehaviorScript, 
				new string [] {CompareValidatorUserID.ClientID, txtUserID.ClientID, txtAddress1.ClientID, txtZip1.ClientID, txtZip2.ClientID, txtAddress2.ClientID});
			this.Page.RegisterClientScriptBlock("_joiningWebServiceBehaviorScript", joiningWebServiceBehaviorScript);

			// Here {0} and {1} are the two Joomin boxes, and {2} to {4} are the year, month and
			// day dropdowns.
			this.joiningJoominCheckScript = string.Format(joiningJoominCheckScript, 
				new string [] {txtJoomin1.ClientID, txtJoomin2.ClientID, drpdnlstYear.ClientID, drpdnlstMonth.ClientID, drpdnlstDay.ClientID});
			this.Page.RegisterClientScriptBlock("_joiningJoominCheckScript", joiningJoominCheckScript);

			txtJoomin1.Attributes["onchange"] = "_birthdayAutoSelect(this.value)";
			
			if (!this.IsPostBack)
			{
				// One year item per year from 1900 on; _birthdayAutoSelect depends on this by
				// using year minus 1900 as the index, so 1985 selects index 85.
				ArrayList alYear = new ArrayList();
				for (int i=1900; i<=DateTime.Now.Year; i++)
					alYear.Add(i);
				drpdnlstYear.DataSource = alYear;
				drpdnlstYear.DataBind();

				if (Request.IsAuthenticated) // 정보 변경은 한다.
				{
					UsersDB user = new UsersDB();
					System.Data.SqlClient.SqlDataReader myReader = user.GetSingleUser(this.Page.User.Identity.Name);
					myReader.Read();
				
					txtEmail.Text		= myReader["Email"].ToString();
					txtName.Text		= myReader["Name"].ToString();
					txtPhone.Text		= myReader["Phone"].ToString();
					txtAddress1.Text	= myReader["Address1"].ToString();
					txtAddress2.Text	= myReader["Address2"].ToString();

					if (myReader["Birthday"] != DBNull.Value)
					{
						DateTime temp = (DateTime) myReader["Birthday"];
						// Dropdown items are matched by text, so month and day pass through
						// int.Parse to drop leading zeros: 1985-03-07 selects "1985", "3" and "7".
						string birthday = temp.ToString("yyyy-MM-dd");
						string [] aBirthday = birthday.Split('-');
						drpdnlstYear.Items.FindByText( aBirthday[0] ).Selected = true;
						drpdnlstMonth.Items.FindByText( int.Parse(aBirthday[1]).ToString() ).Selected = true;
						drpdnlstDay.Items.FindByText(   int.Parse(aBirthday[2]).ToString() ).Selected = true;
					}

					// Kept in ViewState so that btnSubmit_Click can tell on postback whether the
					// Joomin was changed.
					ViewState["Joomin"] = myReader["Joomin"].ToString();
					// Joomin and zip are stored as "first-second" and split on '-' into their two
					// boxes; btnSubmit_Click rejoins them in the same form.
					string [] aJoomin = myReader["Joomin"].ToString().Split('-');
					txtJoomin1.Text = aJoomin[0];
					txtJoomin2.Text = aJoomin[1];

					string [] aZip = myReader["ZipNumber"].ToString().Split('-');
					txtZip1.Text = aZip[0];
					txtZip2.Text = aZip[1];
					myReader.Close();

					txtUserID.Text = this.Page.User.Identity.Name;
					btnUserIDDupCheck.Visible = false;
					txtUserID.Enabled = false;

					// A validator with Visible false does not validate, so in edit mode the fields
					// these two check may be left empty.
					RequiredFieldValidator3.Visible = false;
					RequiredFieldValidator4.Visible = false;

					imgTitleImage.ImageUrl = "/Home/images/UserInfoChange.gif";
				}
			}
		}

		#region Web Form 디자이너에서 생성한 코드
		override protected void OnInit(EventArgs e)
		{
			// CODEGEN: 이 호출은 ASP.NET Web Form 디자이너에 필요합니다.
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// 디자이너 지원에 필요한 메서드입니다. 
		/// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
		/// </summary>
		private void InitializeComponent()
		{    
			this.CustomValidator2.ServerValidate += new System.Web.UI.WebControls.ServerValidateEventHandler(this.CustomValidator2_ServerValidate);
			this.btnSubmit.Click += new System.EventHandler(this.btnSubmit_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}
		#endregion

		private void CustomValidator2_ServerValidate(object source, System.Web.UI.WebControls.ServerValidateEventArgs args)
		{
			bool bValid = CheckJoominNum(txtJoomin1.Text, txtJoomin2.Text);
			args.IsValid = bValid;
		}

		/// <summary>
		/// Requires a 6-digit first part and a 7-digit second part, reads a birth date from the
		/// first part, checks the month and the day, then compares the last digit with a weighted
		/// checksum of the other twelve.
		/// </summary>
		private bool CheckJoominNum(string num1, string num2)
		{
			System.Text.RegularExpressions.Regex regExpr1 = new System.Text.RegularExpressions.Regex("^[0-9]{6}$");
			System.Text.RegularExpressions.Regex regExpr2 = new System.Text.RegularExpressions.Regex("^[0-9]{7}$");

			//숫자인지 여부와 길이를 검사 
			System.Text.RegularExpressions.Match m1 = regExpr1.Match(num1);
			System.Text.RegularExpressions.Match m2 = regExpr2.Match(num2);
			if (!m1.Success || !m2.Success) 
				return false;

			// "850315" gives year 85, month 3 and day 15; a second part starting with '3' or '4'
			// adds 2000 to the year, and any other start adds 1900, giving 1985.
			int intYear = Convert.ToInt32(num1.Substring(0,2));
			int intMonth = Convert.ToInt32(num1.Substring(2,2));
			int intDay =   Convert.ToInt32(num1.Substring(4,2));

			//윤년 계산
			if(num2[0] == '3' || num2[0] == '4')
				intYear += 2000;
			else
				intYear += 1900;
			
			// Any year divisible by 4 allows 29 February days: 1984 allows 29 and 1985 allows 28.
			int leapDay;
			if (intYear % 4 == 0)
				leapDay = 29;
			else
				leapDay = 28;
    
			// Day limits below: leapDay for February, 30 for April, June, September and November,
			// and 31 for the rest.
			if(intMonth < 0 || intMonth > 12)
				return false ;

			//날자 범위를 검사 
			switch(intMonth)
			{
				case 2 :
					if(intDay < 0 || intDay > leapDay)
					{ 						
						return false;
					}
					break;
				case 4 :
					if(intDay < 0 || intDay > 30)
					{ 
						return false; 
					}
					break;
				case 6 :
					if(intDay < 0 || intDay > 30)
					{ 
						return false; 
					}
					break;
				case 9 :
					if(intDay < 0 || intDay > 30)
					{ 
						return false; 
					}
					break;
				case 11 :
					if(intDay < 0 || intDay > 30)
					{ 
						return false; 
					}
					break;
				default :
					if(intDay < 0 || intDay > 31)
					{ 
						return false; 
					}
					break;
			}

			// A character minus 48 is its digit value because '0' has code 48; the twelve digits
			// are weighted 2 to 9 and then 2 to 5.
			int sum = 0;
			sum = (Convert.ToInt32(num1[0])-48)*2;
			sum += (Convert.ToInt32(num1[1])-48)*3;
			sum += (Convert.ToInt32(num1[2])-48)*4;
			sum += (Convert.ToInt32(num1[3])-48)*5;
			sum += (Convert.ToInt32(num1[4])-48)*6;
			sum += (Convert.ToInt32(num1[5])-48)*7;
			sum += (Convert.ToInt32(num2[0])-48)*8;
			sum += (Convert.ToInt32(num2[1])-48)*9;
			sum += (Convert.ToInt32(num2[2])-48)*2;
			sum += (Convert.ToInt32(num2[3])-48)*3;
			sum += (Convert.ToInt32(num2[4])-48)*4;
			sum += (Convert.ToInt32(num2[5])-48)*5;
	
			// A sum of 100 gives 100 mod 11 = 1, then 11 - 1 = 10, then 10 mod 10 = 0, so the
			// seventh digit must be 0.
			int checkSum = (11-(sum % 11)) % 10;
			return Convert.ToInt32(num2[6]-48) == checkSum;
		}
		
		/// <summary>
		/// Every failure ends in PrintMsgBack and every success ends in a redirect to the main page
		/// link from GetLink.
		/// </summary>
		private void btnSubmit_Click(object sender, System.EventArgs e)
		{				
			if(Page.IsValid)
			{
				int	nInsertReturnID;
				string strUserDirectory ;

				string strJoomin = this.txtJoomin1.Text + "-" + this.txtJoomin2.Text;
				string strZipNumber = txtZip1.Text.Trim() + "-" + txtZip2.Text.Trim();
				int nYear = Convert.ToInt32(drpdnlstYear.SelectedItem.Value);
				int nMonth = Convert.ToInt32(drpdnlstMonth.SelectedItem.Value);
				int nDay = Convert.ToInt32(drpdnlstDay.SelectedItem.Value);
				// The three dropdowns are chosen independently, so the day is checked before new
				// DateTime, which would throw: 2023, month 2, day 30 exceeds 28 and stops here.
				if (nDay > DateTime.DaysInMonth(nYear, nMonth))
				{
					CommonMethods.PrintMsgBack("입력하신 정보가 올바르지 않습니다..");
					return;
				}
				DateTime myDate = new DateTime(nYear, nMonth, nDay);

				if (Request.IsAuthenticated) // 정보 변경
				{			
					string strPassword;
					// 비밀번호에 아무것도 기록하지 않은 경우 그대로 둔다는 의미로 해석한다.
					if (txtPassword.Text.Trim() == String.Empty) 
					{
						// A blank password means the current one is kept: the stored value is read
						// back and passed unchanged to ModifyUserInfo.
						UsersDB curUser = new UsersDB();
						System.Data.SqlClient.SqlDataReader pwReader = curUser.GetSingleUser(this.Page.User.Identity.Name);
						pwReader.Read();
						strPassword = pwReader["Password"].ToString();
						pwReader.Close();
					}
					else
						strPassword = txtPassword.Text;

					string strCurJoomin = ViewState["Joomin"].ToString();
					// True only when the submitted Joomin differs from the value ViewState held at
					// first load.
					bool bDeleteCommenrHeaderColumn = strCurJoomin != strJoomin;

					Components.JoiningDB user = new Components.JoiningDB();
					nInsertReturnID = user.ModifyUserInfo(txtUserID.Text, txtName.Text, txtEmail.Text, strPassword, strJoomin,
						myDate, strZipNumber, txtPhone.Text, txtAddress1.Text, txtAddress2.Text,
						bDeleteCommenrHeaderColumn);
					
					if (nInsertReturnID == -2)
						CommonMethods.PrintMsgBack("이미 존제하는 주민번호 입니다.");	
					else if (nInsertReturnID == -3)
						CommonMethods.PrintMsgBack("처리 중 오류로 회원 가입이 되지 않았습니다.");	
					else		
					{
						// The folder name comes from the UserDir value of the usersInfo cookie,
						// and the welcome image is rebuilt in the resolved folder.
						strUserDirectory = Request.Cookies["usersInfo"]["UserDir"];
						strUserDirectory = GetUserDirectoryPath(strUserDirectory, txtUserID.Text);
						Components.PortalUtil.MakeWelcomeImage(txtName.Text, strUserDirectory);
						Response.Redirect(base.GetLink("메인페이지"));
					}			
				}
				else       // 회원 가입
				{
					// The loop stops at the first UsersN that does not exist, leaving strDirName
					// as the last one that does: with Users1 and Users2 present, nInx ends at 3
					// and strDirName is "Users2".
					int nInx = 1;
					string strDirName = string.Empty;
					string strPath = MapPath("/User/UserDir");
					while(true)
					{
						if (!System.IO.Directory.Exists(strPath + "/Users" + nInx))
						{
							break;
						}

						strDirName = "Users" + nInx;
						nInx++;
					}

					// That last bucket is reused while it has fewer than 200 subdirectories;
					// otherwise, or when no bucket exists yet, UsersN at the stopping index is
					// created, such as Users3 or Users1.
					if (strDirName != string.Empty && System.IO.Directory.GetDirectories(strPath + "/" + strDirName).Length < 200)
						strUserDirectory = strDirName;
					else
					{
						System.IO.Directory.CreateDirectory(strPath + "/Users" + nInx);
						strUserDirectory = "Users" + nInx;
					}

					Components.JoiningDB user = new Components.JoiningDB();
					nInsertReturnID = user.AddUser(txtUserID.Text, txtName.Text, txtEmail.Text, txtPassword.Text, strJoomin,
						myDate, strZipNumber, txtPhone.Text, txtAddress1.Text, txtAddress2.Text,
						strUserDirectory, strPath);
					
					// AddUser reports -1, -2 and -3 as separate failures, and any other value
					// counts as a created account, which is signed in with a non-persistent
					// cookie.
					if (nInsertReturnID == -1)
						CommonMethods.PrintMsgBack("이미 존제하는 ID입니다.");	
					else if (nInsertReturnID == -2)
						CommonMethods.PrintMsgBack("이미 존제하는 주민번호 입니다.");	
					else if (nInsertReturnID == -3)
						CommonMethods.PrintMsgBack("처리 중 오류로 회원 가입이 되지 않았습니다.");	
					else		
					{
						strUserDirectory = GetUserDirectoryPath(strUserDirectory, txtUserID.Text);
						Components.PortalUtil.MakeWelcomeImage(txtName.Text, strUserDirectory);

						System.Web.Security.FormsAuthentication.SetAuthCookie(txtUserID.Text, false);
						Response.Redirect(base.GetLink("메인페이지"));
					}			
				}
			}
			else 
				CommonMethods.PrintMsgBack("입력하신 정보가 올바르지 않습니다..");
		}

		/// <summary>
		/// Throws HttpException 400 when the resolved path leaves /User/UserDir, for example
		/// through ".." in userDir or userID. The single trailing separator keeps a sibling such as
		/// UserDir2 from passing the prefix test.
		/// </summary>
		private string GetUserDirectoryPath(string userDir, string userID)
		{
			string basePath = System.IO.Path.GetFullPath(MapPath("/User/UserDir")).TrimEnd(System.IO.Path.DirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
			string fullPath = System.IO.Path.GetFullPath(MapPath("/User/UserDir/" + userDir + "/" + userID));
			if (!fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
				throw new HttpException(400, "Invalid user directory.");
			return fullPath;
		}
		 
		#region 스크립트블럭
		/// <summary>
		/// Template for string.Format, so every literal JavaScript brace is doubled, and a single
		/// added brace would make Format throw. Each address result is split on '$' into option
		/// value and text, and a chosen value is split on '-' into the two zip boxes. Elements like
		/// selSearchedAddrs are found by fixed id, not ClientID.
		/// </summary>
		private string joiningWebServiceBehaviorScript = @"
<script language=""javascript"">
	<!--
		var iCallID;
		var processedID, processedDong;
		var dongInputEntered = false;

		function _CallIDDupCheck(inputID)
		{{
			if (document.getElementById('{1}').value == """")
			{{
				alert(""검사하기 원하는 ID를 입력하세요~~"");
				return;
			}}
			document.getElementById('marqeeIdCheckWaitMag').style.display = """";
			iCallID = joiningWebService.JoiningService.callService(_UserIDCheckResults, ""IDDuplicationCheck"", inputID);
			processedID = inputID;
		}}

		function _CallIZipAddrs(inputDong)
		{{
			//alert(inputDong);
			inputDong = inputDong + '';
			if (document.getElementById('txtInputDong').value == """")
			{{
				alert(""검색하기 원하는 읍,면,동 이름을 입력하세요~~"");
				return;
			}}
			document.getElementById('searchedAddrsTR').style.display = """";
			document.getElementById('marqeeWaitMag').style.display = """";
			iCallID = joiningWebService.JoiningService.callService(_ZipAddrsResults, ""GetZipAddrs"", inputDong);
			processedDong = inputDong;
		}}

		function _UserIDCheckResults(result)
		{{
			if(result.error)
			{{
				var xfaultcode   = result.errorDetail.code;
				var xfaultstring = result.errorDetail.string;
				var xfaultsoap   = result.errorDetail.raw;
				alert(""에러! : "" + xfaultcode + ""  "" + xfaultstring);
			}}
			else
			{{
				document.getElementById('marqeeIdCheckWaitMag').style.display = ""none"";
				if (result.value)
				{{
					alert(""이미 사용중인 ID 입니다."");
					
					var comObj = document.getElementById('{0}');
					comObj.valuetocompare = processedID;

				}}
				else
				{{
					alert(""사용가능한 ID입니다."");
					var comObj = document.getElementById('{0}');
					comObj.valuetocompare = """";
				}}
			}}
		}}

		function _ZipAddrsResults(result)
		{{
			if(result.error)
			{{
				var xfaultcode   = result.errorDetail.code;
				var xfaultstring = result.errorDetail.string;
				var xfaultsoap   = result.errorDetail.raw;
				alert(""에러! : "" + xfaultcode + ""  "" + xfaultstring);
			}}
			else
			{{
				//alert(result.value.length);

				var oSel = document.getElementById('selSearchedAddrs');
				//for (i=1; i<=oSel.options.length; i++)
				for (i=oSel.options.length; i>=1; i--)
				{{
					oSel.options[i] = null;
				}}

				if (result.value.length > 0)
				{{
					oSel.options[0] = new Option('------주소를 선택하세요------','');
					var aTemp;
					for (i=1; i<=result.value.length; i++)
					{{
						aTemp = result.value[i-1].split(""$"");
						oSel.options[i] = new Option(aTemp[1],aTemp[0]);
					}}
					oSel.disabled = false;
				}}
				else
				{{
					oSel.options[0] = new Option('------검색된 주소가 없습니다.------','');
					alert('검색된 주소가 없습니다.');
					oSel.disabled = true;
				}}

				oSel.style.display = """";
				document.getElementById('marqeeWaitMag').style.display = ""none"";
			}}
		}}

		function _joiningWebServiceInit()
		{{
			joiningWebService.useService(""/WebServices/Joining.asmx?WSDL"",""JoiningService"");
		}}

		function _selectSearchedAddrs()
		{{
			var oSel = document.getElementById('selSearchedAddrs');
			if (oSel.selectedIndex < 1) 
				return;
			var val = oSel.options[oSel.selectedIndex].value;
			var address = oSel.options[oSel.selectedIndex].text;
			var aZip = val.split(""-"");
			document.getElementById('{2}').value = address;
			document.getElementById('{3}').value = aZip[0];
			document.getElementById('{4}').value = aZip[1];
			document.getElementById('{5}').focus();
		}}
	//-->
</script>
";

		/// <summary>
		/// Also formatted, so the regex {{6}} comes out as {6}. _CheckJoominNum repeats
		/// CheckJoominNum in the browser and returns the cached m_prevResult when both parts are
		/// unchanged.
		/// </summary>
		private string joiningJoominCheckScript = @"
<SCRIPT LANGUAGE=""JavaScript"">
<!--
var m_joomin1;
var m_joomin2;
var m_prevResult = false;

function _CheckJoominNum(num1, num2)    
{{
	//alert(num1 + "" "" + m_joomin1 + "" "" + num2 + "" "" + m_joomin2)
	//alert(m_prevResult)
	if (num1 == m_joomin1 && num2 == m_joomin2)
		return m_prevResult;

	m_joomin1 = num1;
	m_joomin2 = num2;
	//alert(num1 + "" "" + m_joomin1 + "" "" + num2 + "" "" + m_joomin2)
	var regExpr1 = /^[0-9]{{6}}$/;
	var regExpr2 = /^[0-9]{{7}}$/;

	//숫자인지 여부와 길이를 검사
	if (!regExpr1.test(num1) || !regExpr2.test(num2)) 
		return false;

    var intYear = parseInt(num1.substring(0,2), 10);
    var intMonth = parseInt(num1.substring(2,4), 10);
    var intDay = parseInt(num1.substring(4,6), 10);

	//윤년 계산
	if(num2.charAt(0) == ""3"" || num2.charAt(0) == ""4"")
		intYear += 2000
	else
		intYear += 1900
	
	if (intYear % 4 == 0)
		leapDay = 29;
	else
		leapDay = 28;
    
    if(intMonth < 0 || intMonth > 12)
        return false;

	//날자 범위를 검사
    switch(intMonth)
	{{
        case 2 :
            if(intDay < 0 || intDay > leapDay)
			{{
                return false;
            }}
        case 4 :
            if(intDay < 0 || intDay > 30)
			{{
                return false;
            }}
        case 6 :
            if(intDay < 0 || intDay > 30)
			{{
                return false;
            }}
        case 9 :
            if(intDay < 0 || intDay > 30)
			{{
                return false;
            }}
        case 11 :
            if(intDay < 0 || intDay > 30)
			{{
                return false;
            }}
        default :
            if(intDay < 0 || intDay > 31)
			{{
                return false;
            }}
    }}
    
	var sum;
	sum = num1.charAt(0)*2
	sum += num1.charAt(1)*3
	sum += num1.charAt(2)*4  
	sum += num1.charAt(3)*5
	sum += num1.charAt(4)*6
	sum += num1.charAt(5)*7  
	sum += num2.charAt(0)*8
	sum += num2.charAt(1)*9
	sum += num2.charAt(2)*2  
	sum += num2.charAt(3)*3
	sum += num2.charAt(4)*4
	sum += num2.charAt(5)*5
	
	var checkSum = (11 - (sum % 11)) % 10;

	//alert(""실행되고 있음"");
	return parseInt(num2.charAt(6)) == checkSum
}}

function _birthdayAutoSelect(joomin1)
{{
	var regExpr = /^[0-9]{{6}}$/;
	if (!regExpr.test(joomin1)) 
		return;

    var intYear = parseInt(joomin1.substring(0,2), 10);
    var intMonth = parseInt(joomin1.substring(2,4), 10);
    var intDay = parseInt(joomin1.substring(4,6), 10);
	if (!(intMonth > 0 && intMonth <= 12 && intDay > 0 && intDay <= 31))
		return;

	intYear += 1900

	document.getElementById('{2}').selectedIndex = intYear - 1900;
	document.getElementById('{3}').selectedIndex = intMonth - 1;
	document.getElementById('{4}').selectedIndex = intDay - 1;
}}

function _joiningCheckJoomin(source, args)
{{
	m_prevResult = _CheckJoominNum(document.getElementById('{0}').value, document.getElementById('{1}').value);
	args.IsValid = m_prevResult;
}}

//-->
</SCRIPT>
";
		#endregion
	}
}
