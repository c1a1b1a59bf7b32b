-- PelvoRa (044 with 046, 047): the portal's database, loaded by ./start.sh into database PelvoRa (MariaDB).
-- The code reaches it through the SQL Server stand-in (stubs/SqlServer; its conventions are at the top of
-- Program.cs): a stored procedure call becomes CALL with the parameters matched by name (a procedure's parameters
-- are named as the code's, without '@'); a procedure whose caller reads a return value declares
-- `OUT RETURN_VALUE INT` and sets it. Inside a procedure, qualify column names with a table alias where a
-- parameter has the same name (an unqualified name means the parameter).
--
-- Layout: first the portal framework (issue 13: portal, tabs, templates, pages, modules and their settings,
-- roles, users, global settings, and the framework's procedures), then one section per feature area, each
-- started with a `-- == issue N: area ==` line, holding that area's tables, rows and procedures (procedures
-- between `DELIMITER //` and `DELIMITER ;`). Pages and modules of an area that the framework section lacks are
-- added in the area's section with INSERT INTO Pages / Modules / ModuleSettings.
--
-- Roles: AuthorizedRoles and AuthorizedEditRoles are ';'-separated role names ("A;B;"). "All Users" is passed by
-- everyone, guests included; every signed-in user has "Users"; "Administrators" holds the last tab (관리), which
-- grants the admin links. A page opens with its template (PageTemplates.TemplateSrc) and its modules
-- (Modules, in ModuleOrder, each in its PaneName); a module whose .ascx does not exist yet is left out.
-- GetLink(name) gives /DesktopDefault.aspx?pageid=<PageID of the page with that PageName>.

-- == issue 13: portal framework ==
CREATE TABLE Portals (
	PortalID	INT NOT NULL PRIMARY KEY,
	PortalName	VARCHAR(50) NOT NULL
);

CREATE TABLE Tabs (
	TabID		INT NOT NULL PRIMARY KEY,
	PortalID	INT NOT NULL,
	TabOrder	INT NOT NULL,
	TabName		VARCHAR(50) NOT NULL,
	AuthorizedRoles	VARCHAR(256) NOT NULL
);

CREATE TABLE PageTemplates (
	TemplateID	INT NOT NULL PRIMARY KEY,
	TemplateName	VARCHAR(50) NOT NULL,
	TemplateSrc	VARCHAR(100) NOT NULL
);

CREATE TABLE Pages (
	PageID		INT NOT NULL PRIMARY KEY,
	TabID		INT NOT NULL,
	PageOrder	INT NOT NULL,
	PageName	VARCHAR(50) NOT NULL UNIQUE,
	TemplateID	INT NOT NULL,
	AuthorizedRoles	VARCHAR(256) NOT NULL
);

CREATE TABLE Modules (
	ModuleID	INT NOT NULL PRIMARY KEY,
	PageID		INT NOT NULL,
	ModuleOrder	INT NOT NULL,
	PaneName	VARCHAR(50) NOT NULL,
	ModuleTitle	VARCHAR(100) NOT NULL,
	DesktopSrc	VARCHAR(100) NOT NULL,
	CacheTime	INT NOT NULL DEFAULT 0,		-- seconds; 0 = not cached
	AuthorizedEditRoles	VARCHAR(256) NOT NULL
);

CREATE TABLE ModuleSettings (
	ModuleID	INT NOT NULL,
	SettingName	VARCHAR(50) NOT NULL,
	SettingValue	VARCHAR(1500) NOT NULL,
	PRIMARY KEY (ModuleID, SettingName)
);

CREATE TABLE Roles (
	RoleID		INT NOT NULL PRIMARY KEY,
	PortalID	INT NOT NULL,
	RoleName	VARCHAR(50) NOT NULL
);

CREATE TABLE Users (
	UserID		VARCHAR(12) NOT NULL PRIMARY KEY,
	Password	VARCHAR(20) NOT NULL,
	Name		VARCHAR(20) NOT NULL,
	Email		VARCHAR(100) NOT NULL,
	Joomin		CHAR(14) NOT NULL,
	Birthday	DATETIME NULL,
	ZipNumber	CHAR(7) NOT NULL,
	Phone		VARCHAR(20) NOT NULL,
	Address1	VARCHAR(100) NOT NULL,
	Address2	VARCHAR(100) NOT NULL,
	UserDirectory	VARCHAR(50) NOT NULL,
	RegDate		DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE UserRoles (
	UserID		VARCHAR(12) NOT NULL,
	RoleID		INT NOT NULL,
	PRIMARY KEY (UserID, RoleID)
);

CREATE TABLE GlobalSettings (
	SettingName	VARCHAR(50) NOT NULL PRIMARY KEY,
	SettingValue	TEXT NOT NULL
);

INSERT INTO Portals VALUES (1, 'PelvoRa');

-- DesktopTabs in TabOrder; the last one is the admin tab.
INSERT INTO Tabs VALUES
	(1, 1, 1, '홈', 'All Users;'),
	(2, 1, 2, '강좌', 'All Users;'),
	(3, 1, 3, '자료실', 'All Users;'),
	(4, 1, 4, '클럽', 'All Users;'),
	(5, 1, 5, '쇼핑', 'All Users;'),
	(6, 1, 6, '메일', 'Users;'),
	(7, 1, 7, '마이페이지', 'Users;'),
	(8, 1, 8, '관리', 'Administrators;');

INSERT INTO PageTemplates VALUES
	(1, 'AdminTemplate01', '/Templates/AdminTemplate01.ascx'),
	(2, 'AdminTemplate011', '/Templates/AdminTemplate011.ascx'),
	(3, 'ClubsTemplate01', '/Templates/ClubsTemplate01.ascx'),
	(4, 'DotNetTemplate01', '/Templates/DotNetTemplate01.ascx'),
	(5, 'GeneralTemplate01', '/Templates/GeneralTemplate01.ascx'),
	(6, 'GeneralTemplate02', '/Templates/GeneralTemplate02.ascx'),
	(7, 'HomeTemplate01', '/Templates/HomeTemplate01.ascx'),
	(8, 'MyPageTemplate01', '/Templates/MyPageTemplate01.ascx'),
	(9, 'ShopTemplate01', '/Templates/ShopTemplate01.ascx'),
	(10, 'WebmailTemplate01', '/Templates/WebmailTemplate01.ascx');

-- Pages: (PageID, TabID, PageOrder, PageName, TemplateID, AuthorizedRoles). The first page (tab 1, order 1) is
-- the home page, opened when no pageid is given. web.config's loginUrl names page 2 (로그인).
INSERT INTO Pages VALUES
	(1, 1, 1, '메인페이지', 7, 'All Users;'),
	(2, 1, 2, '로그인', 5, 'All Users;'),
	(3, 1, 3, '회원가입', 5, 'All Users;'),
	(4, 1, 4, '공지사항', 6, 'All Users;'),
	(10, 2, 1, '강좌메인', 4, 'All Users;'),
	(11, 2, 2, '강좌게시판_목록', 4, 'All Users;'),
	(12, 2, 3, '강좌게시판_내용', 4, 'All Users;'),
	(13, 2, 4, '강좌게시판_쓰기', 4, 'Users;'),
	(14, 2, 5, '강좌게시판_수정', 4, 'Users;'),
	(15, 2, 6, '강좌게시판_답변', 4, 'Users;'),
	(20, 3, 1, '자료실리스트', 4, 'All Users;'),
	(21, 3, 2, '자료실글쓰기', 4, 'Users;'),
	(22, 3, 3, '자료실글수정', 4, 'Users;'),
	(23, 3, 4, '자료실평가', 4, 'Users;'),
	(30, 4, 1, '클럽메인', 3, 'All Users;'),
	(31, 4, 2, '클럽리스트', 3, 'All Users;'),
	(32, 4, 3, '클럽만들기', 3, 'Users;'),
	(33, 4, 4, '클럽서브메인', 3, 'Users;'),
	(34, 4, 5, '클럽관리', 3, 'Users;'),
	(35, 4, 6, '클럽회원보기', 3, 'Users;'),
	(36, 4, 7, '클럽보드_목록', 3, 'Users;'),
	(37, 4, 8, '클럽보드_내용', 3, 'Users;'),
	(38, 4, 9, '클럽보드_쓰기', 3, 'Users;'),
	(39, 4, 10, '클럽보드_수정', 3, 'Users;'),
	(40, 4, 11, '클럽보드_답변', 3, 'Users;'),
	(41, 4, 12, '클럽일반보드_목록', 3, 'All Users;'),
	(42, 4, 13, '클럽일반보드_내용', 3, 'All Users;'),
	(43, 4, 14, '클럽일반보드_쓰기', 3, 'Users;'),
	(44, 4, 15, '클럽일반보드_수정', 3, 'Users;'),
	(45, 4, 16, '클럽일반보드_답변', 3, 'Users;'),
	(50, 5, 1, '쇼핑메인', 9, 'All Users;'),
	(51, 5, 2, '쇼핑카데고리별제품목록', 9, 'All Users;'),
	(52, 5, 3, '쇼핑제품상세', 9, 'All Users;'),
	(53, 5, 4, '쇼핑장바구니', 9, 'All Users;'),
	(60, 6, 1, '메일메인', 10, 'Users;'),
	(61, 6, 2, '메일읽기', 10, 'Users;'),
	(62, 6, 3, '메일쓰기', 10, 'Users;'),
	(63, 6, 4, '메일수신확인', 10, 'Users;'),
	(64, 6, 5, '주소록관리', 10, 'Users;'),
	(70, 7, 1, '마이페이지메인', 8, 'Users;'),
	(71, 7, 2, '사용자메세지관리', 8, 'Users;'),
	(72, 7, 3, '유저아바타설정', 8, 'Users;'),
	(80, 8, 1, '관리메인', 1, 'Administrators;'),
	(81, 8, 2, '쇼핑세일이미지설정', 2, 'Administrators;'),
	(82, 8, 3, '쇼핑배지이미지설정', 2, 'Administrators;');

-- Modules: (ModuleID, PageID, ModuleOrder, PaneName, ModuleTitle, DesktopSrc, CacheTime, AuthorizedEditRoles).
-- ModuleID = PageID * 10 + n.
INSERT INTO Modules VALUES
	(11, 1, 1, 'LeftPane', '로그인', '/Home/LoginBox.ascx', 0, 'Administrators;'),
	(12, 1, 2, 'LeftPane', '사용자 정보', '/Home/UserInfoView.ascx', 0, 'Administrators;'),
	(13, 1, 3, 'ContentPane', '홈', '/Home/Home01.ascx', 0, 'Administrators;'),
	(14, 1, 4, 'RightPane', '새 글', '/Home/FragBoard1.ascx', 60, 'Administrators;'),
	(21, 2, 1, 'LeftPane', '메뉴', '/GeneralMenu.ascx', 0, 'Administrators;'),
	(22, 2, 2, 'ContentPane', '로그인', '/Home/Login.ascx', 0, 'Administrators;'),
	(23, 2, 3, 'ContentPane', '로그인', '/Admin/SignIn.ascx', 0, 'Administrators;'),	-- stand-in until issue 14: delete this row and Admin/SignIn.ascx
	(31, 3, 1, 'LeftPane', '메뉴', '/GeneralMenu.ascx', 0, 'Administrators;'),
	(32, 3, 2, 'ContentPane', '회원가입', '/Home/Joining.ascx', 0, 'Administrators;'),
	(41, 4, 1, 'LeftPane', '메뉴', '/GeneralMenu.ascx', 0, 'Administrators;'),
	(42, 4, 2, 'ContentPane', '공지사항', '/Announcements.ascx', 0, 'Administrators;'),
	(43, 4, 3, 'RightPane', '연락처', '/Contacts.ascx', 0, 'Administrators;'),
	(101, 10, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(102, 10, 2, 'ContentPane', '강좌', '/NewStudy/CommonBoard/Main.ascx', 0, 'Administrators;'),
	(111, 11, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(112, 11, 2, 'ContentPane', '강좌 게시판', '/NewStudy/Lacture/LactureList.ascx', 0, 'Administrators;'),
	(121, 12, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(122, 12, 2, 'ContentPane', '강좌 게시판', '/NewStudy/Lacture/ContentBody.ascx', 0, 'Administrators;'),
	(131, 13, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(132, 13, 2, 'ContentPane', '강좌 게시판', '/NewStudy/Lacture/Write.ascx', 0, 'Administrators;'),
	(141, 14, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(142, 14, 2, 'ContentPane', '강좌 게시판', '/NewStudy/Lacture/LactureEdit.ascx', 0, 'Administrators;'),
	(151, 15, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(152, 15, 2, 'ContentPane', '강좌 게시판', '/NewStudy/Lacture/LactureReply.ascx', 0, 'Administrators;'),
	(201, 20, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(202, 20, 2, 'ContentPane', '자료실', '/NewStudy/DownloadBoard/DownloadList.ascx', 0, 'Administrators;'),
	(203, 20, 3, 'RightPane', '새 자료', '/NewStudy/DownloadBoard/DownloadMainFragment.ascx', 60, 'Administrators;'),
	(211, 21, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(212, 21, 2, 'ContentPane', '자료 올리기', '/NewStudy/DownloadBoard/DownloadWrite.ascx', 0, 'Administrators;'),
	(221, 22, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(222, 22, 2, 'ContentPane', '자료 고치기', '/NewStudy/DownloadBoard/DownloadEdit.ascx', 0, 'Administrators;'),
	(231, 23, 1, 'LeftPane', '강좌 메뉴', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(232, 23, 2, 'ContentPane', '의견', '/NewStudy/DownloadBoard/ReviewsList.ascx', 0, 'Administrators;'),
	(233, 23, 3, 'ContentPane', '의견 쓰기', '/NewStudy/DownloadBoard/ReviewsWrite.ascx', 0, 'Administrators;'),
	(234, 23, 4, 'ContentPane', '평가', '/NewStudy/DownloadBoard/VoteWrite.ascx', 0, 'Administrators;'),
	(301, 30, 1, 'ContentPane', '클럽', '/Clubs/ClubsMain.ascx', 0, 'Administrators;'),
	(302, 30, 2, 'ContentPane', '클럽 분류', '/Clubs/FragClubClass.ascx', 0, 'Administrators;'),
	(303, 30, 3, 'ContentPane', '클럽 공지사항', '/Clubs/FragAnnouncements.ascx', 0, 'Administrators;'),
	(311, 31, 1, 'ContentPane', '클럽 목록', '/Clubs/ClubClassList.ascx', 0, 'Administrators;'),
	(321, 32, 1, 'ContentPane', '클럽 만들기', '/Clubs/ClubCreate.ascx', 0, 'Administrators;'),
	(331, 33, 1, 'ContentPane', '클럽', '/Clubs/ClubSubMain.ascx', 0, 'Administrators;'),
	(341, 34, 1, 'ContentPane', '클럽 관리', '/Clubs/ClubMangement.ascx', 0, 'Administrators;'),
	(351, 35, 1, 'ContentPane', '클럽 회원', '/Clubs/MemberList.ascx', 0, 'Administrators;'),
	(361, 36, 1, 'ContentPane', '클럽 게시판', '/Clubs/Board/ClubList.ascx', 0, 'Administrators;'),
	(371, 37, 1, 'ContentPane', '클럽 게시판', '/Clubs/Board/ClubContentBody.ascx', 0, 'Administrators;'),
	(381, 38, 1, 'ContentPane', '클럽 게시판', '/Clubs/Board/ClubWrite.ascx', 0, 'Administrators;'),
	(391, 39, 1, 'ContentPane', '클럽 게시판', '/Clubs/Board/ClubEdit.ascx', 0, 'Administrators;'),
	(401, 40, 1, 'ContentPane', '클럽 게시판', '/Clubs/Board/ClubReply.ascx', 0, 'Administrators;'),
	(411, 41, 1, 'ContentPane', '클럽 공지사항', '/NewStudy/Lacture/LactureList.ascx', 0, 'Administrators;'),
	(421, 42, 1, 'ContentPane', '클럽 공지사항', '/NewStudy/Lacture/ContentBody.ascx', 0, 'Administrators;'),
	(431, 43, 1, 'ContentPane', '클럽 공지사항', '/NewStudy/Lacture/Write.ascx', 0, 'Administrators;'),
	(441, 44, 1, 'ContentPane', '클럽 공지사항', '/NewStudy/Lacture/LactureEdit.ascx', 0, 'Administrators;'),
	(451, 45, 1, 'ContentPane', '클럽 공지사항', '/NewStudy/Lacture/LactureReply.ascx', 0, 'Administrators;'),
	(501, 50, 1, 'ContentPane', '쇼핑 분류', '/Shop/ShopMasterViewLeftMenu.ascx', 0, 'Administrators;'),
	(502, 50, 2, 'ContentPane', '쇼핑', '/Shop/ShopMain.ascx', 0, 'Administrators;'),
	(511, 51, 1, 'ContentPane', '쇼핑 분류', '/Shop/ShopMasterViewLeftMenu.ascx', 0, 'Administrators;'),
	(512, 51, 2, 'ContentPane', '제품 목록', '/Shop/ShopProdList.ascx', 0, 'Administrators;'),
	(521, 52, 1, 'ContentPane', '쇼핑 분류', '/Shop/ShopMasterViewLeftMenu.ascx', 0, 'Administrators;'),
	(522, 52, 2, 'ContentPane', '제품', '/Shop/ShopProdDetail.ascx', 0, 'Administrators;'),
	(531, 53, 1, 'ContentPane', '장바구니', '/Shop/ShoppingCartList.ascx', 0, 'Administrators;'),
	(601, 60, 1, 'LeftPane', '메일 메뉴', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(602, 60, 2, 'ContentPane', '메일', '/WebMail/WebmailMain.ascx', 0, 'Administrators;'),
	(611, 61, 1, 'LeftPane', '메일 메뉴', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(612, 61, 2, 'ContentPane', '메일 읽기', '/WebMail/WebmailReadMail.ascx', 0, 'Administrators;'),
	(621, 62, 1, 'LeftPane', '메일 메뉴', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(622, 62, 2, 'ContentPane', '메일 쓰기', '/WebMail/WebmailWriteMail.ascx', 0, 'Administrators;'),
	(631, 63, 1, 'LeftPane', '메일 메뉴', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(632, 63, 2, 'ContentPane', '수신 확인', '/WebMail/ReceptionCheck.ascx', 0, 'Administrators;'),
	(641, 64, 1, 'LeftPane', '메일 메뉴', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(642, 64, 2, 'ContentPane', '주소록', '/WebMail/AddressBookManage.ascx', 0, 'Administrators;'),
	(701, 70, 1, 'LeftPane', '마이페이지 메뉴', '/MyPage/MyPageLeftMenu.ascx', 0, 'Administrators;'),
	(702, 70, 2, 'ContentPane', '마이페이지', '/MyPage/MyPageMain.ascx', 0, 'Administrators;'),
	(711, 71, 1, 'LeftPane', '마이페이지 메뉴', '/MyPage/MyPageLeftMenu.ascx', 0, 'Administrators;'),
	(712, 71, 2, 'ContentPane', '메세지', '/MyPage/MyPage.ascx', 0, 'Administrators;'),
	(721, 72, 1, 'LeftPane', '마이페이지 메뉴', '/MyPage/MyPageLeftMenu.ascx', 0, 'Administrators;'),
	(722, 72, 2, 'ContentPane', '아바타', '/MyPage/UserAvatarManage.ascx', 0, 'Administrators;'),
	(801, 80, 1, 'LeftPane', '메뉴', '/GeneralMenu.ascx', 5, 'Administrators;'),
	(811, 81, 1, 'ContentPane', '세일 이미지', '/Shop/ShopSetUpSaleDaltavan.ascx', 0, 'Administrators;'),
	(821, 82, 1, 'ContentPane', '베스트/추천 이미지', '/Shop/ShopSetUpBothDaltavan.ascx', 0, 'Administrators;');

-- LactureList reads the board number from its module setting TableID (boards: issue 15's BBSInfo rows;
-- board 1 = 강좌게시판_*, board 2 = '클럽 공지사항' with the 클럽일반보드_* pages).
INSERT INTO ModuleSettings VALUES
	(112, 'TableID', '1'),
	(411, 'TableID', '2');

INSERT INTO Roles VALUES
	(1, 1, 'Administrators'),
	(2, 1, 'Users'),
	(3, 1, 'All Users');

-- Passwords: admin / admin, member / member.
INSERT INTO Users (UserID, Password, Name, Email, Joomin, Birthday, ZipNumber, Phone, Address1, Address2, UserDirectory) VALUES
	('admin', 'admin', '관리자', 'admin@127.0.0.1', '800101-1000008', '1980-01-01', '135-080', '02-000-0000', '서울시 강남구', '1번지', 'Users1'),
	('member', 'member', '회원', 'member@127.0.0.1', '850505-2000003', '1985-05-05', '135-080', '02-000-0001', '서울시 강남구', '2번지', 'Users1');

INSERT INTO UserRoles VALUES
	('admin', 1),
	('admin', 2),
	('member', 2);

INSERT INTO GlobalSettings VALUES
	('hotNewsContent', '<b>PelvoRa</b>에 오신 것을 환영합니다.'),
	('MailLimitSize', '20');

DELIMITER //

-- DesktopTabs, in order (PortalSettings).
CREATE PROCEDURE PortalGetTabs()
BEGIN
	SELECT t.PortalID, t.TabID, t.TabName, t.AuthorizedRoles
	FROM Tabs t
	ORDER BY t.TabOrder;
END //

-- Every page with its template, in tab and page order (PortalSettings: the active page and GetLink).
CREATE PROCEDURE PortalGetPages()
BEGIN
	SELECT p.PageID, p.TabID, p.PageName, pt.TemplateSrc, p.AuthorizedRoles
	FROM Pages p
		JOIN Tabs t ON t.TabID = p.TabID
		JOIN PageTemplates pt ON pt.TemplateID = p.TemplateID
	ORDER BY t.TabOrder, p.PageOrder;
END //

-- The modules of a page, in order (PortalSettings.ActivePage.Modules).
CREATE PROCEDURE PortalGetPageModules(IN PageID INT)
BEGIN
	SELECT m.ModuleID, m.PaneName, m.CacheTime, m.DesktopSrc, m.AuthorizedEditRoles
	FROM Modules m
	WHERE m.PageID = PageID
	ORDER BY m.ModuleOrder;
END //

-- A module's settings (PortalSettings.GetModuleSettings, PortalModuleControl.Settings).
CREATE PROCEDURE PortalGetModuleSettings(IN ModuleID INT)
BEGIN
	SELECT s.SettingName, s.SettingValue
	FROM ModuleSettings s
	WHERE s.ModuleID = ModuleID;
END //

-- The roles of a user (Global: the portalroles cookie).
CREATE PROCEDURE PortalGetUserRoles(IN UserID VARCHAR(12))
BEGIN
	SELECT r.RoleName
	FROM UserRoles ur
		JOIN Roles r ON r.RoleID = ur.RoleID
	WHERE ur.UserID = UserID;
END //

-- A user's name and folder (Global: the usersInfo cookie).
CREATE PROCEDURE PortalGetUserInfo(IN UserID VARCHAR(12))
BEGIN
	SELECT u.Name, u.UserDirectory
	FROM Users u
	WHERE u.UserID = UserID;
END //

DELIMITER ;
