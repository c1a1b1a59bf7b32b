/*
 * Builds a club's sub-main page from a skin template. Page_Load reads the club id from the request
 * and loads club info through ClubsUtil.GetClubInfo, which caches it. It fills htSymboleSubstance
 * with a value for each {{...}} symbol, then reads the skin either from the club's own HTML or
 * from a file chosen through the ClubSkinTypes setting. RealizeSymbols first collects definition
 * blocks into htSymboleDef. The text between the layout symbols is then cut at each symbol: the
 * plain text becomes LiteralControls, SetupEachControl turns each symbol into a control, and all
 * of them are appended in order to placehdrClubSubMain. ClubsUtil also holds the sysop, vice-sysop
 * and admin permission checks.
 */
namespace PelvoRa.Clubs
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using System.Text.RegularExpressions;
	using System.Collections;
	using System.Configuration;
	using System.Data.SqlClient;
	using System.IO;
	using PelvoRa;
	using PelvoRa.Components;
	using Mywl = MyWebLibs.Utilities.CommonMethods;


	/// <summary>
	/// Only the board dropdown is rebuilt on every request; the symbol tables and the rendered skin
	/// are built on the first load only.
	/// </summary>
	public abstract class ClubSubMain : PortalModuleControlEx
	{
		#region 스킨 심볼 정의
		#region 레이아웃
		/// <summary>
		/// Only the text between these two symbols is rendered; definition blocks may sit anywhere
		/// in the skin because GetPortion searches the whole skin text.
		/// </summary>
		const string LAYOUT_OPEN = "{{레이아웃시작}}";
		const string LAYOUT_CLOSE = "{{레이아웃끝}}";
		#endregion

		#region 일반
		const string CLUB_ID = "{{클럽NO}}"; 
		const string CLUB_DIR = "{{클럽디랙터리}}";

		/// <summary>
		/// The logo symbol has no entry in htSymboleSubstance; SetupEachControl builds its img tag
		/// directly.
		/// </summary>
		const string CLUB_LOGO = "{{클럽로고}}";
		const string CLUB_SUBJECT = "{{클럽제목}}";

		const string CLUB_SYSOP_ID = "{{시삽ID}}";
		const string CLUB_SYSOP_NAME = "{{시삽이름}}";
		const string CLUB_SYSOP_EMAIL = "{{시삽EMAIL}}";
		const string CLUB_SYSOP_EMAIL_SEND_LINK = "{{시삽EMAIL링크}}";

		const string CLUB_MEMBER_COUNT = "{{회원수}}";
		/// <summary>
		/// Stored as a DateTime rather than a string, and formatted only when it is rendered.
		/// </summary>
		const string CLUB_CREATED_DATE = "{{개설일}}";

		const string CLUB_INTRO_HTML = "{{소개}}";

		const string CLUB_CLASS_NAME = "{{분류이름}}";
		const string CLUB_CLASS_IMAGE_PATH = "{{분류이미지}}";
		#endregion

		#region 서브클럽메인화면관련
		const string CLUB_PUBLIC_TYPE = "{{클럽유형}}";
		#endregion

		#region 메뉴
		/// <summary>
		/// Replaced by _drpdnlstMenuList itself, not by text.
		/// </summary>
		const string CLUB_SELECT_BOARD = "{{게시판선택박스}}";
		const string CLUB_SUB_CLUB_HOME_LINK = "{{서브클럽홈링크}}";
		const string CLUB_MEMBER_LIST_LINK = "{{회원목록링크}}";
		const string CLUB_JOIN_INFO_MODIFY_LINK = "{{가입정보변경링크}}";
		const string CLUB_WITHDRAWAL_LINK = "{{회원탈퇴링크}}";
		const string CLUB_MANAGEMENT_LINK = "{{클럽관리링크}}";
		#endregion

		#region 일반정의
		/// <summary>
		/// Each begin/end pair encloses text that RealizeSymbols stores in htSymboleDef under the
		/// matching symbol: a DateTime format pattern for the created date, and link text for the
		/// menu links.
		/// </summary>
		const string DEF_CREATED_DATE_BEGIN = "{{개설일정의시작}}";
		const string DEF_CREATED_DATE_END = "{{개설일정의끝}}";

		const string DEF_SUB_CLUB_HOME_LINK_BEGIN = "{{서브클럽홈링크정의시작}}";
		const string DEF_SUB_CLUB_HOME_LINK_END = "{{서브클럽홈링크정의끝}}";

		const string DEF_MEMBER_LIST_BEGIN = "{{회원목록링크정의시작}}";
		const string DEF_MEMBER_LIST_END = "{{회원목록링크정의끝}}";

		const string DEF_JOIN_INFO_MODIFY_BEGIN = "{{가입정보변경링크정의시작}}";
		const string DEF_JOIN_INFO_MODIFY_END = "{{가입정보변경링크정의끝}}";

		const string DEF_CLUB_WITHDRAWAL_BEGIN = "{{회원탈퇴링크정의시작}}";
		const string DEF_CLUB_WITHDRAWAL_END = "{{회원탈퇴링크정의끝}}";

		const string DEF_CLUB_MANAGEMENT_BEGIN = "{{클럽관리링크정의시작}}";
		const string DEF_CLUB_MANAGEMENT_END = "{{클럽관리링크정의끝}}";
		#endregion
		#endregion

		/// <summary>
		/// A board symbol is this prefix, one digit and "}}", which renders a FragClubBoard. Adding
		/// CLUB_BOARD_SUBJECT_E in place of "}}" renders that board's subject. Only one digit is
		/// read, so boards 1 to 9 are supported.
		/// </summary>
		const string CLUB_BOARD_F = "{{클럽게시판";
		const string CLUB_BOARD_SUBJECT_E = "제목}}";

		/// <summary>
		/// Every rendered control is appended here, in skin order.
		/// </summary>
		protected PlaceHolder placehdrClubSubMain;

		//스킨 심볼 구성
		Hashtable htSymboleSubstance = new Hashtable();
		/// <summary>
		/// Maps a symbol to its definition-block text; the value is null when the skin has no such
		/// block.
		/// </summary>
		Hashtable htSymboleDef = new Hashtable();
		/// <summary>
		/// Maps a board-subject symbol to one LiteralControl that is shared by the subject symbol
		/// and the board fragment, whichever of the two appears first.
		/// </summary>
		Hashtable htBoardSubject = new Hashtable();

		//클럽정보 저장 변수
		int _clubId;
		string _clubDir;
		string _subject;
		string _sysopId;
		string _sysopName;
		string _sysopEmail;
		int _memberCount;
		DateTime _CreatedDate;
		string _introHtml;

		int _classId;
		string _className;
		string _classImagePath;

		//클럽공개형태정보 저장 변수
		readonly string[] aPublicType = {"Free", "공개", "비공개"};
		/// <summary>
		/// Looked up in aPublicType using the stored byte as the index, so 0, 1 and 2 are the
		/// expected values.
		/// </summary>
		string _publicType;

		//메일쓰기 링크 생성을 위해..
		string _sendEmailLink;

		//클럽게시판 컨트롤
		DropDownList _drpdnlstMenuList;

		//클럽메뉴 링크 구성
		HyperLink _hyplnkSubClubHome;
		HyperLink _hyplnkMemberList;
		HyperLink _hyplnkJoinInfoModify;
		HyperLink _hyplnkClubWithdrawal;
		HyperLink _hyplnkClubManagement;
		#region Web Form 디자이너에서 생성한 코드입니다.
		/// <summary>
		/// Rebuilds the dropdown and rewires its handler before anything else because ASP.NET
		/// raises SelectedIndexChanged on postback only for a control that exists again after Load.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
            //서브클럽번호 추출
			_clubId = Mywl.RequestInt(Request.Params["clubId"],  -1);
			
			//서브클럽 설치디랙터리 구성
			_clubDir = "clubId_" + _clubId.ToString();
			// This is a physical path, used only to test whether the club's logo file exists.
			_clubDir = Page.MapPath("/Clubs/ClubsDir/" + _clubDir);

			//클럽게시판 목록 구성
			ClubsDB cDB = new ClubsDB();
			_drpdnlstMenuList = new DropDownList();
			_drpdnlstMenuList.ID = "drpdnlstMenuList";

			// The reader is closed right after DataBind, which has already copied the Subject/ID
			// pairs into the list items.
			SqlDataReader dr = cDB.GetBoardList(_clubId);
			_drpdnlstMenuList.DataSource = dr;

			_drpdnlstMenuList.DataTextField = "Subject";
			_drpdnlstMenuList.DataValueField = "ID";
			_drpdnlstMenuList.DataBind();
			dr.Close();

			//첫번째에 선택 안함 표시
			_drpdnlstMenuList.Items.Insert(0, new ListItem("-- 게시판 선택 --", "0"));

			// AutoPostBack makes a selection post back at once, so
			// drpdnlstMenuList_SelectedIndexChanged can redirect.
			_drpdnlstMenuList.AutoPostBack = true;
			_drpdnlstMenuList.SelectedIndexChanged += new System.EventHandler(this.drpdnlstMenuList_SelectedIndexChanged);

			// On a postback only the dropdown is added (else branch), because the handler
			// redirects after Load.
			if(!IsPostBack) //최초로 로드됐다면,,
			{
                //서브클럽정보 가져옴
				ClubInfo clubInfo = ClubsUtil.GetClubInfo(this, _clubId);
				
				_subject = clubInfo.subject;
				_sysopId = clubInfo.sysopId;
				_sysopName = clubInfo.sysopName;
				_sysopEmail = clubInfo.sysopEmail;
				_memberCount = clubInfo.memberCount;
				_CreatedDate = clubInfo.CreatedDate;

				_introHtml = clubInfo.introHtml;

				_classId = clubInfo.classId;
				// The stored public-type byte selects the text from aPublicType.
				_publicType = aPublicType[clubInfo.publicType];

				//이메일보내기 링크
				_sendEmailLink = GetLink("메일쓰기");
				_sendEmailLink += "&mode=send&to=" + Server.UrlEncode(_sysopName + " <" + _sysopEmail +">");
 
				_className = clubInfo.className;
				_classImagePath = clubInfo.classImagePath;

				//클럽메뉴 링크 구성
				_hyplnkSubClubHome = new HyperLink();
				_hyplnkSubClubHome.NavigateUrl = GetLink("클럽서브메인") + "&clubId=" + _clubId;

				_hyplnkMemberList = new HyperLink();
				_hyplnkMemberList.NavigateUrl = GetLink("클럽회원보기") + "&clubId=" + _clubId;

				_hyplnkJoinInfoModify = new HyperLink();
				// The main-page link goes inside a JavaScript string literal with '=' replaced by
				// '^' and '&' by '$'; for example, "x=1&y=2" becomes "x^1$y^2".
				_hyplnkJoinInfoModify.NavigateUrl = "javascript:OpenJoinInfoModifyWin(" + _clubId + ",'" + GetLink("클럽메인").Replace("=", "^").Replace("&", "$") + "')";

				_hyplnkClubWithdrawal = new HyperLink();
				_hyplnkClubWithdrawal.NavigateUrl = "javascript:WithdrawalFromClub(" + _clubId + ",'" + GetLink("클럽메인").Replace("=", "^").Replace("&", "$") + "')";

				//관리바로가기는 권한별로
				_hyplnkClubManagement = new HyperLink();
				string userId = Page.User.Identity.Name;
				// Only the sysop or a user in the ClubAuthRoles roles gets a URL; for anyone else
				// the hyperlink is still added, but with no NavigateUrl.
				if (userId == _sysopId || ClubsUtil.CheckUserIsAdmin(userId))
					_hyplnkClubManagement.NavigateUrl = GetLink("클럽관리") + "&clubId=" + _clubId;

                //스킨 심볼 영역 구성
				htSymboleSubstance.Add(CLUB_ID, _clubId.ToString());
				// Skins get the virtual directory here, while _clubDir holds the physical one.
				htSymboleSubstance.Add(CLUB_DIR, "/Clubs/ClubsDir/clubId_" + _clubId);
				// The text fields are HTML-encoded. The intro HTML, the e-mail link and the
				// public-type text are inserted as they are.
				htSymboleSubstance.Add(CLUB_SUBJECT, Server.HtmlEncode(_subject));

				htSymboleSubstance.Add(CLUB_SYSOP_ID, Server.HtmlEncode(_sysopId));
				htSymboleSubstance.Add(CLUB_SYSOP_NAME, Server.HtmlEncode(_sysopName));
				htSymboleSubstance.Add(CLUB_SYSOP_EMAIL, Server.HtmlEncode(_sysopEmail));
				htSymboleSubstance.Add(CLUB_SYSOP_EMAIL_SEND_LINK, _sendEmailLink);

				htSymboleSubstance.Add(CLUB_MEMBER_COUNT, _memberCount.ToString());
				htSymboleSubstance.Add(CLUB_CREATED_DATE, _CreatedDate);

				htSymboleSubstance.Add(CLUB_INTRO_HTML, _introHtml);

				htSymboleSubstance.Add(CLUB_CLASS_NAME, Server.HtmlEncode(_className));
				htSymboleSubstance.Add(CLUB_CLASS_IMAGE_PATH, Server.HtmlEncode(_classImagePath));

				htSymboleSubstance.Add(CLUB_PUBLIC_TYPE, _publicType);

				//클럽메뉴 링크 구성
				htSymboleSubstance.Add(CLUB_SUB_CLUB_HOME_LINK, _hyplnkSubClubHome);
				htSymboleSubstance.Add(CLUB_MEMBER_LIST_LINK, _hyplnkMemberList);
				htSymboleSubstance.Add(CLUB_JOIN_INFO_MODIFY_LINK, _hyplnkJoinInfoModify);
				htSymboleSubstance.Add(CLUB_WITHDRAWAL_LINK, _hyplnkClubWithdrawal);
				htSymboleSubstance.Add(CLUB_MANAGEMENT_LINK, _hyplnkClubManagement);

                //스킨 데이터를 가져옴
				string strSkin;

				// Skin type 0 uses the club's own MainHtml. Any other value is a 1-based index
				// into the ';'-separated ClubSkinTypes entries of the form "n=path". For example,
				// with "1=a.htm;2=b.htm" and type 2, the page reads /Clubs/b.htm. Only the path
				// part of the entry is used.
				if(clubInfo.skinType == 0)
				{
					strSkin = clubInfo.mainHtml;
					
				}
				else
				{
					string[] clubSkins = System.Configuration.ConfigurationSettings.AppSettings["ClubSkinTypes"].Split(';');
					string[] typeNumFilePair = clubSkins[clubInfo.skinType - 1].Split('=');				
					string clubSkinPath;

					clubSkinPath = typeNumFilePair[1];
					// The file is decoded with Encoding.Default, the system's ANSI code page.
					StreamReader sr = new StreamReader(
						(new FileStream(MapPath("/Clubs/" + clubSkinPath), FileMode.Open, FileAccess.Read))
						, System.Text.Encoding.Default);

					strSkin = sr.ReadToEnd();
					sr.Close();
				}

				#region 스킨 적용
				// Matches "{{", one or more characters that are not braces, then "}}". The
				// positions found in the whole skin are what GetPortion uses to cut out definition
				// blocks.
				Regex r = new Regex("(?<symbol>{{[^{}]+}})");
				MatchCollection mc = r.Matches(strSkin);
				try
				{
					//중요정의구조적용심볼 지정
					RealizeSymbols(mc, strSkin);

					// A null result means either layout symbol is missing; the thrown message is
					// shown by the catch block below.
					string clubLayoutFrame = GetPortion(strSkin, LAYOUT_OPEN, LAYOUT_CLOSE, mc);
					if(clubLayoutFrame == null)
						throw new Exception("{{레이아웃시작}}과(이나) {{레이아웃끝}}의 정의가 잘못되었습니다.");

					// The frame is matched again so that Index values are relative to
					// clubLayoutFrame, the string that GetFrontPortion and GetBackPortion cut.
					MatchCollection layoutMatches = r.Matches(clubLayoutFrame);
					if(layoutMatches.Count > 0 )
					{
						// Emits the text before the first symbol once, then each symbol's control
						// followed by the text up to the next symbol. For example, "A{{x}}B{{y}}C"
						// gives A, x, B, y, C. A layout with no symbols outputs nothing.
						for(int i = 0; i<layoutMatches.Count; i++)
						{
							if(i == 0)
							{
								string v = GetFrontPortion(clubLayoutFrame, layoutMatches, i);
								if(v != string.Empty) AddLiteralControlToPage(v);
						
								SetupEachControl(layoutMatches[i]);						
						
								v = GetBackPortion(clubLayoutFrame, layoutMatches, i);
								if(v != string.Empty) AddLiteralControlToPage(v);
							}
							else
							{
								SetupEachControl(layoutMatches[i]);

								string v = GetBackPortion(clubLayoutFrame, layoutMatches, i);
								if(v != string.Empty) AddLiteralControlToPage(v);								
							}

						}
					}
				}
					//스킨을 적용하지 못하였을때의 에러 메시지 구현
				catch(Exception exc)
				{
					// Controls added before the exception stay in the placeholder; the menu and
					// the error message follow them.
					SubClubMenu sCM = (SubClubMenu) Page.LoadControl("~/Clubs/SubClubMenu.ascx");
					placehdrClubSubMain.Controls.Add(sCM);
					placehdrClubSubMain.Controls.Add(new LiteralControl("<br><br><b>스킨에 오류가있습니다.</b><br><br><br>"));
					placehdrClubSubMain.Controls.Add(new LiteralControl(exc.Message));
					placehdrClubSubMain.Controls.Add(new LiteralControl("<br><br>"));
				}
				#endregion
			}
			else
				placehdrClubSubMain.Controls.Add(_drpdnlstMenuList);
		}

		/// <summary>
		/// InitializeComponent must run before base.OnInit so that Page_Load is attached before the
		/// Load event fires.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent()
		{
			this.Load += new EventHandler(this.Page_Load);
		}
		#endregion
		#region 이벤트 핸들러

		/// <summary>
		/// Runs after Page_Load on the postback, so _clubId is already set. The item value is the
		/// board id, and the index goes along as dlIdx2. Choosing the first item gives TableId=0.
		/// </summary>
		private void drpdnlstMenuList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int tableID = Convert.ToInt32(((DropDownList)sender).SelectedItem.Value);

			Response.Redirect(
				GetLink("클럽보드_목록") +
				"&clubId=" + _clubId +
				"&TableId=" + tableID +
				"&dlIdx2=" + ((DropDownList)sender).SelectedIndex
				); 
		}
		#endregion
		#region 스킨적용 보조 함수

		/// <summary>
		/// Turns one layout symbol into output. Special symbols are handled in the switch, board
		/// symbols by their prefix, and every other symbol by its string in htSymboleSubstance.
		/// </summary>
		private void SetupEachControl(Match m)
		{
			string symbol = m.Value;
			switch(symbol)
			{
				//로고 이미지
				case CLUB_LOGO:					
					// Tests the club's physical directory for the logo and falls back to the
					// shared default image.
					string strLogoFile = Path.Combine(_clubDir, "ClubLogo.jpg");
					if(File.Exists(strLogoFile))
						AddLiteralControlToPage("<img src='/Clubs/ClubsDir/clubId_" + _clubId.ToString() + "/ClubLogo.jpg'>");
					else
						AddLiteralControlToPage("<img src='/Clubs/Images/ClubLogo.jpg'>");
					return ;

				case CLUB_CREATED_DATE:
					// Definition text, if present, is used as the DateTime format pattern;
					// otherwise the date is shown as yyyy-MM-dd.
					string v = (string) htSymboleDef[symbol];
					if(v == null)
					{
						DateTime dt = (DateTime) htSymboleSubstance[symbol];
						AddLiteralControlToPage(dt.ToString("yyyy-MM-dd"));
					}
					else
					{
						DateTime dt = (DateTime) htSymboleSubstance[symbol];
						AddLiteralControlToPage(dt.ToString(v));
					}
					return ;

				//클럽메뉴
				case CLUB_SUB_CLUB_HOME_LINK:
					// The link text comes from the skin's definition block, or from the built-in
					// label when no block exists; the same rule applies to the four cases below.
					HyperLink hl = (HyperLink) htSymboleSubstance[symbol];
					v = (string) htSymboleDef[symbol];
					if(v == null)
						hl.Text = "서브클럽 홈";
					else
						hl.Text = v;
					placehdrClubSubMain.Controls.Add(hl);
					return ;

				case CLUB_MEMBER_LIST_LINK:
					hl = (HyperLink) htSymboleSubstance[symbol];
					v = (string) htSymboleDef[symbol];
					if(v == null)
						hl.Text = "회원 목록";
					else
						hl.Text = v;
					placehdrClubSubMain.Controls.Add(hl);
					return ;

				case CLUB_JOIN_INFO_MODIFY_LINK:
					hl = (HyperLink) htSymboleSubstance[symbol];
					v = (string) htSymboleDef[symbol];
					if(v == null)
						hl.Text = "가입정보 수정";
					else
						hl.Text = v;
					placehdrClubSubMain.Controls.Add(hl);
					return ;

				case CLUB_WITHDRAWAL_LINK:
					hl = (HyperLink) htSymboleSubstance[symbol];
					v = (string) htSymboleDef[symbol];
					if(v == null)
						hl.Text = "클럽 탈퇴";
					else
						hl.Text = v;
					placehdrClubSubMain.Controls.Add(hl);
					return ;

				case CLUB_MANAGEMENT_LINK:
					hl = (HyperLink) htSymboleSubstance[symbol];
					v = (string) htSymboleDef[symbol];
					if(v == null)
						hl.Text = "클럽 관리";
					else
						hl.Text = v;
					placehdrClubSubMain.Controls.Add(hl);
					return ;

				//게시판목록
				case CLUB_SELECT_BOARD:
					placehdrClubSubMain.Controls.Add(_drpdnlstMenuList);					
					return ;

				default:
					break;
			}

			// For example, "{{클럽게시판3}}" yields "3" and the key "{{클럽게시판3제목}}". The first of the
			// two symbols to appear creates the shared LiteralControl, and the second reuses it.
			if(symbol.StartsWith(CLUB_BOARD_F))
			{
				string strBoardId = symbol.Substring(CLUB_BOARD_F.Length, 1);
				
				string strBoardSubject = CLUB_BOARD_F + strBoardId + CLUB_BOARD_SUBJECT_E;
				LiteralControl lc = (LiteralControl) htBoardSubject[strBoardSubject];

				if(lc == null) 
				{
					lc = new LiteralControl();
					htBoardSubject[strBoardSubject] = lc;
				}

				if(symbol.EndsWith(CLUB_BOARD_SUBJECT_E))
				{
					placehdrClubSubMain.Controls.Add(lc);
				}
				else
				{
					FragClubBoard fragClubBoard = (FragClubBoard) Page.LoadControl("~/Clubs/FragClubBoard.ascx");
					// The board skin is the definition text stored under "{{클럽게시판N}}", and it is
					// null when the skin has no such block.
					fragClubBoard.BoardSkin = (string) htSymboleDef[symbol];
					fragClubBoard.SubjectControl = lc;

					placehdrClubSubMain.Controls.Add(fragClubBoard);
				}

				return ;
			}

			// A symbol found in neither table gives a null look-up here.
			string v2 = (string) htSymboleSubstance[symbol];
			AddLiteralControlToPage(v2);
		}

		/// <summary>
		/// Hashtable.Add accepts a null value, so each menu and date symbol gets an entry even
		/// without a definition block. Board definitions are added only for the digits 1 to 9 whose
		/// block is present.
		/// </summary>
		private void RealizeSymbols(MatchCollection mc, string strSkin)
		{
			htSymboleDef.Add(CLUB_CREATED_DATE, GetPortion(strSkin, DEF_CREATED_DATE_BEGIN, DEF_CREATED_DATE_END, mc));

			htSymboleDef.Add(CLUB_SUB_CLUB_HOME_LINK, GetPortion(strSkin, DEF_SUB_CLUB_HOME_LINK_BEGIN, DEF_SUB_CLUB_HOME_LINK_END, mc));
			htSymboleDef.Add(CLUB_MEMBER_LIST_LINK, GetPortion(strSkin, DEF_MEMBER_LIST_BEGIN, DEF_MEMBER_LIST_END, mc));
			htSymboleDef.Add(CLUB_JOIN_INFO_MODIFY_LINK, GetPortion(strSkin, DEF_JOIN_INFO_MODIFY_BEGIN, DEF_JOIN_INFO_MODIFY_END, mc));
			htSymboleDef.Add(CLUB_WITHDRAWAL_LINK, GetPortion(strSkin, DEF_CLUB_WITHDRAWAL_BEGIN, DEF_CLUB_WITHDRAWAL_END, mc));
			htSymboleDef.Add(CLUB_MANAGEMENT_LINK, GetPortion(strSkin, DEF_CLUB_MANAGEMENT_BEGIN, DEF_CLUB_MANAGEMENT_END, mc));


			string v;
			for(int i = 1; i <= 9; i++)
			{
				string pattern = CLUB_BOARD_F + i + "정의시작}}";
				string strPattern = CLUB_BOARD_F + i + "정의끝}}";

				if((v = GetPortion(strSkin, pattern, strPattern, mc)) != null)
				{

					string strKey = CLUB_BOARD_F + i + "}}";
					htSymboleDef.Add(strKey, v);
				}
			}
		}

		private void AddLiteralControlToPage(string text)
		{
			placehdrClubSubMain.Controls.Add(new LiteralControl(text));
		}
		/// <summary>
		/// Returns the text between the end of the previous match and the start of this one, or
		/// everything before the first match; for "A{{x}}B", index 0 gives "A".
		/// </summary>
		private string GetFrontPortion(string origin, MatchCollection mc, int index)
		{
			if(index == 0)
				return origin.Substring(0, mc[index].Index);
			else 
				return origin.Substring(mc[index-1].Index
					+ mc[index-1].Length,
					mc[index].Index - (mc[index-1].Index
					+ mc[index-1].Length)
					);
		}
		/// <summary>
		/// Returns the text between the end of this match and the start of the next one, or the
		/// rest of the string after the last match; for "{{x}}B{{y}}C", index 1 gives "C".
		/// </summary>
		private string GetBackPortion(string origin, MatchCollection mc, int index)
		{
			if(index == mc.Count -1)
				return origin.Substring(mc[index].Index
					+ mc[index].Length
					);
			else 
				return origin.Substring(mc[index].Index
					+ mc[index].Length,
					mc[index+1].Index - (mc[index].Index
					+ mc[index].Length)
					);
		}
		/// <summary>
		/// Uses the first occurrence of each symbol. For "x{{A}}hi!{{B}}", the start is 6 and {{B}}
		/// is at 9, so the result is "hi!". If the end symbol comes first the length is negative
		/// and Substring throws, which Page_Load's catch reports.
		/// </summary>
		private string GetPortion(string origin, string startSymbol, string endSymbol, MatchCollection mc)
		{
            //조사하고자 하는 영역의 시작 심볼을 가져옴
			Match localMatch = FindMatche(mc, startSymbol);
			if(localMatch == null) return null;

			//조사하고자 하는 영역의 끝 심볼을 가져옴
			Match endLocalMatch = FindMatche(mc, endSymbol);
			if(endLocalMatch == null) return null;

			int beginNum = localMatch.Index + localMatch.Length;
			int portionLength = endLocalMatch.Index - beginNum;

			return origin.Substring(beginNum, portionLength);
		}

		/// <summary>
		/// Compares the whole matched text exactly, case-sensitively, and returns the earliest
		/// match.
		/// </summary>
		private Match FindMatche(MatchCollection mc, string search)
		{
			foreach(Match localMatch in mc)
				if(search == localMatch.Value)
					return localMatch;
			return null;
		}
		#endregion
	}
	//===============================================================
	#region ClubsUtil
	public class ClubsUtil
	{
		/// <summary>
		/// Results are cached under "objClub_" plus the id, so later calls within the cache period
		/// skip both database reads.
		/// </summary>
		public static ClubInfo GetClubInfo(PortalModuleControlEx module, int clubId)
		{
			//클럽정보 가져옴
			string strObjInfo = "objClub_" + clubId;
			ClubInfo clubInfo = (ClubInfo) module.GetObjectFromCache(strObjInfo);
			if(clubInfo == null)
			{
				ClubsDB cDB = new ClubsDB();
				SqlDataReader dr = cDB.GetClub(clubId);
				dr.Read();

				clubInfo = new ClubInfo();
				clubInfo.subject = dr["Subject"].ToString();
				clubInfo.sysopId = dr["SysopId"].ToString();
				clubInfo.viceSysopId = dr["ViceSysopIDs"].ToString();
				clubInfo.sysopName = dr["Name"].ToString();
				clubInfo.sysopEmail = dr["Email"].ToString();
				clubInfo.memberCount = (int)dr["MemberCount"];
				clubInfo.CreatedDate = (DateTime)dr["CreatedDate"];
				clubInfo.frontTableName = dr["FrontTableName"].ToString();
				clubInfo.introHtml = dr["IntroHtml"].ToString();
				clubInfo.mainHtml = dr["MainHtml"].ToString();
				// Unboxing requires the column to hold exactly a byte, so skinType and PublicType
				// must come back as tinyint values.
				clubInfo.skinType = (byte) dr["skinType"];

				clubInfo.classId = (int)dr["ClassID"];
				clubInfo.publicType = (byte)dr["PublicType"];

				dr.Close();

				// The class name and image path come from a second query keyed by the club's
				// ClassID.
				SqlDataReader drClass = cDB.GetClass(clubInfo.classId);
				drClass.Read();
				clubInfo.className = drClass["Name"].ToString();
				clubInfo.classImagePath = drClass["ImagePath"].ToString();
				drClass.Close();

				module.SetObjectToCache(strObjInfo, clubInfo, 20);
			}

			return clubInfo;
		}

		/// <summary>
		/// Grants authority to the sysop (after trimming the stored id), to any vice sysop in the
		/// ';'-separated list, or to a member of the ClubAuthRoles roles.
		/// </summary>
		public static bool CheckUserAuthority(string userId, PelvoRa.Components.ClubInfo clubInfo)
		{
			if( userId == clubInfo.sysopId.Trim() || FindMatch(userId, clubInfo.viceSysopId) || CheckUserIsAdmin(userId) )
				return true;
			else
				return false;
		}

		/// <summary>
		/// Any board whose BBSType is not 0 returns true for every user; only type 0 boards need
		/// the sysop, vice-sysop or admin check.
		/// </summary>
		public static bool CheckUserAuthorityForGongJi(string userId, PelvoRa.Components.ClubInfo clubInfo, PelvoRa.Components.BoardClubInfo boardInfo)
		{
			//공지사항일 경우 비공개가 아니면 모두 쓰기 가능
			if(boardInfo.BBSType != 0)	//1: 공지사항, 2: 가입인사, 3: 탈퇴인사 등을 위해 !=으로 조회
				return true;

			if( userId == clubInfo.sysopId.Trim() || FindMatch(userId, clubInfo.viceSysopId) || CheckUserIsAdmin(userId) )
				return true;
			else
				return false;
		}

		//find와 search를 서로 비교하여 찿으면 true 아니면 false
		private static bool FindMatch(string find, string search)
		{
			// Empty segments are skipped, so "a;;b" or a trailing ';' never matches an empty id;
			// the comparison is exact and case-sensitive.
			foreach(string temp in search.Split(';'))
				if(temp != string.Empty && find == temp)
					return true;
			return false;
		}

		//회원이 어드민인지 확인하여 true, false를 반환한다.
		public static bool CheckUserIsAdmin(string userId)
		{
			// The userId argument is not used; PortalSecurity.IsInRoles checks the roles of the
			// current request's user against the configured role list.
			string isAdminString = System.Configuration.ConfigurationSettings.AppSettings["ClubAuthRoles"];
			return PortalSecurity.IsInRoles(isAdminString);
		}

		//서브클럽 전체회원 - 회원등급별 보기, 서브클럽 상세회원, 서브클럽비밀번호에서 사용
		public static string GetGenParam()
		{
			// Since param1 is empty, the result always ends with '&'; for example, page=3 gives
			// "page=3&".
			HttpRequest Request=HttpContext.Current.Request;
						
			string param1 = "";
			string param2 = Mywl.RequestStr(Request.Params["page"], "");

			return "page=" + param2 + "&" + param1; 
		}
	}
	#endregion
}
