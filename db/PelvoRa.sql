-- PelvoRa (044 with 046, 047): the portal's database, loaded by ./start.sh into database PelvoRa (MariaDB).
-- The code reaches it through the SQL Server stand-in (stubs/SqlServer; its conventions are at the top of
-- Program.cs): a stored procedure call becomes CALL with the parameters matched by name (a procedure's parameters
-- are named as the code's, without '@'); a procedure whose caller reads a return value declares
-- `OUT RETURN_VALUE INT` and sets it. Inside a procedure, qualify column names with a table alias where a
-- parameter has the same name (an unqualified name means the parameter).
--
-- Layout: first the portal framework (portal, tabs, templates, pages, modules and their settings,
-- roles, users, global settings, and the framework's procedures), then one section per feature area, each
-- started with a `-- == area ==` line, holding that area's tables, rows and procedures (procedures
-- between `DELIMITER //` and `DELIMITER ;`). Pages and modules of an area that the framework section lacks are
-- added in the area's section with INSERT INTO Pages / Modules / ModuleSettings.
--
-- Roles: AuthorizedRoles and AuthorizedEditRoles are ';'-separated role names ("A;B;"). "All Users" is passed by
-- everyone, guests included; every signed-in user has "Users"; "Administrators" holds the last tab (관리), which
-- grants the admin links. A page opens with its template (PageTemplates.TemplateSrc) and its modules
-- (Modules, in ModuleOrder, each in its PaneName).
-- GetLink(name) gives /DesktopDefault.aspx?pageid=<PageID of the page with that PageName>.

-- == portal framework ==
CREATE TABLE Tabs (
	TabID		INT NOT NULL PRIMARY KEY,
	PortalID	INT NOT NULL,
	TabOrder	INT NOT NULL,
	AuthorizedRoles	VARCHAR(256) NOT NULL
);

CREATE TABLE PageTemplates (
	TemplateID	INT NOT NULL PRIMARY KEY,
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
	UserDirectory	VARCHAR(50) NOT NULL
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

-- DesktopTabs in TabOrder; the last one is the admin tab.
INSERT INTO Tabs VALUES
	(1, 1, 1, 'All Users;'),	-- 홈
	(2, 1, 2, 'All Users;'),	-- 강좌
	(3, 1, 3, 'All Users;'),	-- 자료실
	(4, 1, 4, 'All Users;'),	-- 클럽
	(5, 1, 5, 'All Users;'),	-- 쇼핑
	(6, 1, 6, 'Users;'),	-- 메일
	(7, 1, 7, 'Users;'),	-- 마이페이지
	(8, 1, 8, 'Administrators;');	-- 관리

INSERT INTO PageTemplates VALUES
	(1, '/Templates/AdminTemplate01.ascx'),
	(2, '/Templates/AdminTemplate011.ascx'),
	(3, '/Templates/ClubsTemplate01.ascx'),
	(4, '/Templates/DotNetTemplate01.ascx'),
	(5, '/Templates/GeneralTemplate01.ascx'),
	(6, '/Templates/GeneralTemplate02.ascx'),
	(7, '/Templates/HomeTemplate01.ascx'),
	(8, '/Templates/MyPageTemplate01.ascx'),
	(9, '/Templates/ShopTemplate01.ascx'),
	(10, '/Templates/WebmailTemplate01.ascx');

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

-- Modules: (ModuleID, PageID, ModuleOrder, PaneName, DesktopSrc, CacheTime, AuthorizedEditRoles).
-- ModuleID = PageID * 10 + n.
INSERT INTO Modules VALUES
	(11, 1, 1, 'LeftPane', '/Home/LoginBox.ascx', 0, 'Administrators;'),
	(12, 1, 2, 'LeftPane', '/Home/UserInfoView.ascx', 0, 'Administrators;'),
	(13, 1, 3, 'ContentPane', '/Home/Home01.ascx', 0, 'Administrators;'),
	(14, 1, 4, 'RightPane', '/Home/FragBoard1.ascx', 0, 'Administrators;'),
	(21, 2, 1, 'LeftPane', '/GeneralMenu.ascx', 0, 'Administrators;'),
	(22, 2, 2, 'ContentPane', '/Home/Login.ascx', 0, 'Administrators;'),
	(31, 3, 1, 'LeftPane', '/GeneralMenu.ascx', 0, 'Administrators;'),
	(32, 3, 2, 'ContentPane', '/Home/Joining.ascx', 0, 'Administrators;'),
	(41, 4, 1, 'LeftPane', '/GeneralMenu.ascx', 0, 'Administrators;'),
	(42, 4, 2, 'ContentPane', '/Announcements.ascx', 0, 'Administrators;'),
	(43, 4, 3, 'RightPane', '/Contacts.ascx', 0, 'Administrators;'),
	(101, 10, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(102, 10, 2, 'ContentPane', '/NewStudy/CommonBoard/Main.ascx', 0, 'Administrators;'),
	(111, 11, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(112, 11, 2, 'ContentPane', '/NewStudy/Lacture/LactureList.ascx', 0, 'Administrators;'),
	(121, 12, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(122, 12, 2, 'ContentPane', '/NewStudy/Lacture/ContentBody.ascx', 0, 'Administrators;'),
	(131, 13, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(132, 13, 2, 'ContentPane', '/NewStudy/Lacture/Write.ascx', 0, 'Administrators;'),
	(141, 14, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(142, 14, 2, 'ContentPane', '/NewStudy/Lacture/LactureEdit.ascx', 0, 'Administrators;'),
	(151, 15, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(152, 15, 2, 'ContentPane', '/NewStudy/Lacture/LactureReply.ascx', 0, 'Administrators;'),
	(201, 20, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(202, 20, 2, 'ContentPane', '/NewStudy/DownloadBoard/DownloadList.ascx', 0, 'Administrators;'),
	(203, 20, 3, 'RightPane', '/NewStudy/DownloadBoard/DownloadMainFragment.ascx', 60, 'Administrators;'),
	(211, 21, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(212, 21, 2, 'ContentPane', '/NewStudy/DownloadBoard/DownloadWrite.ascx', 0, 'Administrators;'),
	(221, 22, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(222, 22, 2, 'ContentPane', '/NewStudy/DownloadBoard/DownloadEdit.ascx', 0, 'Administrators;'),
	(231, 23, 1, 'LeftPane', '/NewStudy/Menu.ascx', 0, 'Administrators;'),
	(232, 23, 2, 'ContentPane', '/NewStudy/DownloadBoard/ReviewsList.ascx', 0, 'Administrators;'),
	(233, 23, 3, 'ContentPane', '/NewStudy/DownloadBoard/ReviewsWrite.ascx', 0, 'Administrators;'),
	(234, 23, 4, 'ContentPane', '/NewStudy/DownloadBoard/VoteWrite.ascx', 0, 'Administrators;'),
	(301, 30, 1, 'ContentPane', '/Clubs/ClubsMain.ascx', 0, 'Administrators;'),
	(302, 30, 2, 'ContentPane', '/Clubs/FragClubClass.ascx', 0, 'Administrators;'),
	(303, 30, 3, 'ContentPane', '/Clubs/FragAnnouncements.ascx', 0, 'Administrators;'),
	(311, 31, 1, 'ContentPane', '/Clubs/ClubClassList.ascx', 0, 'Administrators;'),
	(321, 32, 1, 'ContentPane', '/Clubs/ClubCreate.ascx', 0, 'Administrators;'),
	(331, 33, 1, 'ContentPane', '/Clubs/ClubSubMain.ascx', 0, 'Administrators;'),
	(341, 34, 1, 'ContentPane', '/Clubs/ClubMangement.ascx', 0, 'Administrators;'),
	(351, 35, 1, 'ContentPane', '/Clubs/MemberList.ascx', 0, 'Administrators;'),
	(361, 36, 1, 'ContentPane', '/Clubs/Board/ClubList.ascx', 0, 'Administrators;'),
	(371, 37, 1, 'ContentPane', '/Clubs/Board/ClubContentBody.ascx', 0, 'Administrators;'),
	(381, 38, 1, 'ContentPane', '/Clubs/Board/ClubWrite.ascx', 0, 'Administrators;'),
	(391, 39, 1, 'ContentPane', '/Clubs/Board/ClubEdit.ascx', 0, 'Administrators;'),
	(401, 40, 1, 'ContentPane', '/Clubs/Board/ClubReply.ascx', 0, 'Administrators;'),
	(411, 41, 1, 'ContentPane', '/NewStudy/Lacture/LactureList.ascx', 0, 'Administrators;'),
	(421, 42, 1, 'ContentPane', '/NewStudy/Lacture/ContentBody.ascx', 0, 'Administrators;'),
	(431, 43, 1, 'ContentPane', '/NewStudy/Lacture/Write.ascx', 0, 'Administrators;'),
	(441, 44, 1, 'ContentPane', '/NewStudy/Lacture/LactureEdit.ascx', 0, 'Administrators;'),
	(451, 45, 1, 'ContentPane', '/NewStudy/Lacture/LactureReply.ascx', 0, 'Administrators;'),
	(501, 50, 1, 'ContentPane', '/Shop/ShopMasterViewLeftMenu.ascx', 0, 'Administrators;'),
	(502, 50, 2, 'ContentPane', '/Shop/ShopMain.ascx', 0, 'Administrators;'),
	(511, 51, 1, 'ContentPane', '/Shop/ShopMasterViewLeftMenu.ascx', 0, 'Administrators;'),
	(512, 51, 2, 'ContentPane', '/Shop/ShopProdList.ascx', 0, 'Administrators;'),
	(521, 52, 1, 'ContentPane', '/Shop/ShopMasterViewLeftMenu.ascx', 0, 'Administrators;'),
	(522, 52, 2, 'ContentPane', '/Shop/ShopProdDetail.ascx', 0, 'Administrators;'),
	(531, 53, 1, 'ContentPane', '/Shop/ShoppingCartList.ascx', 0, 'Administrators;'),
	(601, 60, 1, 'LeftPane', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(602, 60, 2, 'ContentPane', '/WebMail/WebmailMain.ascx', 0, 'Administrators;'),
	(611, 61, 1, 'LeftPane', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(612, 61, 2, 'ContentPane', '/WebMail/WebmailReadMail.ascx', 0, 'Administrators;'),
	(621, 62, 1, 'LeftPane', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(622, 62, 2, 'ContentPane', '/WebMail/WebmailWriteMail.ascx', 0, 'Administrators;'),
	(631, 63, 1, 'LeftPane', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(632, 63, 2, 'ContentPane', '/WebMail/ReceptionCheck.ascx', 0, 'Administrators;'),
	(641, 64, 1, 'LeftPane', '/WebMail/WebmailLeftMenu.ascx', 0, 'Administrators;'),
	(642, 64, 2, 'ContentPane', '/WebMail/AddressBookManage.ascx', 0, 'Administrators;'),
	(701, 70, 1, 'LeftPane', '/MyPage/MyPageLeftMenu.ascx', 0, 'Administrators;'),
	(702, 70, 2, 'ContentPane', '/MyPage/MyPageMain.ascx', 0, 'Administrators;'),
	(711, 71, 1, 'LeftPane', '/MyPage/MyPageLeftMenu.ascx', 0, 'Administrators;'),
	(712, 71, 2, 'ContentPane', '/MyPage/MyPage.ascx', 0, 'Administrators;'),
	(721, 72, 1, 'LeftPane', '/MyPage/MyPageLeftMenu.ascx', 0, 'Administrators;'),
	(722, 72, 2, 'ContentPane', '/MyPage/UserAvatarManage.ascx', 0, 'Administrators;'),
	(801, 80, 1, 'LeftPane', '/GeneralMenu.ascx', 5, 'Administrators;'),
	(811, 81, 1, 'ContentPane', '/Shop/ShopSetUpSaleDaltavan.ascx', 0, 'Administrators;'),
	(821, 82, 1, 'ContentPane', '/Shop/ShopSetUpBothDaltavan.ascx', 0, 'Administrators;');

-- LactureList reads the board number from its module setting TableID (boards: the lecture boards' BBSInfo rows;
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
	('admin', 1);

INSERT INTO GlobalSettings VALUES
	('hotNewsContent', '<b>PelvoRa</b>에 오신 것을 환영합니다.'),
	('MailLimitSize', '20');

DELIMITER //

-- DesktopTabs, in order (PortalSettings).
CREATE PROCEDURE PortalGetTabs()
BEGIN
	SELECT t.PortalID, t.TabID, t.AuthorizedRoles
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

DELIMITER ;

-- == lecture boards ==
-- Boards of NewStudy/Lacture (BoardLactureDB): one BBSInfo row per board; each board keeps its posts in the
-- table BBSTable and their attachments in `<BBSTable>Files`, both made by LactureCreateBoard (UpdateBBSInfo
-- makes them for a board the administrator adds). A post: ID, its thread (GroupID), its place in the list
-- (`Order`: the list shows Order descending; a new post takes the highest, a reply the place just under its
-- parent) and its depth (TreeID). Board 1 is the lecture board of the 강좌게시판_* pages; board 2 ('클럽 공지사항',
-- table ClubMainAnnouncement01, which ClubsDB.GetClubAnnouncementRecent also reads) is a lecture board too,
-- shown by the 클럽일반보드_* pages (FragAnnouncements finds it by its subject).
CREATE TABLE BBSInfo (
	BBSID			INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	BBSSubject		VARCHAR(50) NOT NULL,
	BBSTable		VARCHAR(50) NOT NULL,
	BBSHtml			MEDIUMTEXT NOT NULL,
	BBSDisplayType		TINYINT UNSIGNED NOT NULL DEFAULT 0,	-- 0 subject text, 1 image, 2 html
	BBSImage		VARCHAR(80) NOT NULL DEFAULT '',
	BBSRoles		VARCHAR(50) NOT NULL DEFAULT '',	-- roles that write and manage ("A;B;")
	BBSImageHeadName	VARCHAR(40) NOT NULL DEFAULT '',
	BBSCssClassHead		VARCHAR(20) NOT NULL DEFAULT '',
	BBSMessage		VARCHAR(50) NOT NULL DEFAULT '',
	BBSMsgContent		VARCHAR(50) NOT NULL DEFAULT '',
	BBSMsgDisplay		BOOLEAN NOT NULL DEFAULT 0,
	BBSType			TINYINT UNSIGNED NOT NULL DEFAULT 0,	-- 0: every user writes, replies, edits own posts
	BBSPageNameContent	VARCHAR(50) NOT NULL,
	BBSPageNameEdit		VARCHAR(50) NOT NULL,
	BBSPageNameList		VARCHAR(50) NOT NULL,
	BBSPageNameReply	VARCHAR(50) NOT NULL,
	BBSPageNameWrite	VARCHAR(50) NOT NULL
);

-- The board a home-page fragment module shows (Home/FragBoard1, Home/Admin/EditFragBoard).
CREATE TABLE FragBoardSettings (
	ModuleID		INT NOT NULL PRIMARY KEY,
	bbsId			INT NOT NULL,
	fragBoardType		TINYINT UNSIGNED NOT NULL,	-- FragBoardTemplate1..3 (0 = popup links)
	openWindowAtStart	BOOLEAN NOT NULL
);

DELIMITER //

-- A board's post table and its Files table, unless they exist.
CREATE PROCEDURE LactureCreateBoard(IN TableName VARCHAR(50))
BEGIN
	SET @lacture_sql = CONCAT('CREATE TABLE IF NOT EXISTS `', REPLACE(TableName, '`', '``'), '` (',
		'ID BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY, GroupID INT NOT NULL, `Order` INT NOT NULL, ',
		'TreeID INT NOT NULL DEFAULT 0, Subject VARCHAR(100) NOT NULL, Writer VARCHAR(20) NOT NULL, ',
		'UserID VARCHAR(12) NOT NULL DEFAULT '''', Email VARCHAR(40) NOT NULL DEFAULT '''', Content LONGTEXT NOT NULL, ',
		'Password VARCHAR(12) NOT NULL DEFAULT '''', UserIP VARCHAR(20) NOT NULL DEFAULT '''', ',
		'Format TINYINT UNSIGNED NOT NULL DEFAULT 0, FileCount TINYINT UNSIGNED NOT NULL DEFAULT 0, ',
		'UseAvatar BOOLEAN NOT NULL DEFAULT 0, AvatarExpression TINYINT UNSIGNED NOT NULL DEFAULT 0, ',
		'Viewed INT NOT NULL DEFAULT 0, RegDate DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, KEY (GroupID), KEY (`Order`))');
	PREPARE s FROM @lacture_sql; EXECUTE s; DEALLOCATE PREPARE s;
	SET @lacture_sql = CONCAT('CREATE TABLE IF NOT EXISTS `', REPLACE(CONCAT(TableName, 'Files'), '`', '``'), '` (',
		'blfID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, blfPID BIGINT NOT NULL, blfFileName CHAR(30) NOT NULL, ',
		'blfSize INT NOT NULL, blfContent LONGBLOB NOT NULL, KEY (blfPID))');
	PREPARE s FROM @lacture_sql; EXECUTE s; DEALLOCATE PREPARE s;
END //

CREATE PROCEDURE SP_LACTURE_GET_ALL_BOARD_INFO()
BEGIN
	SELECT b.BBSID, b.BBSSubject FROM BBSInfo b ORDER BY b.BBSID;
END //

CREATE PROCEDURE SP_LACTURE_GET_BOARD_INFO(IN BoardID INT)
BEGIN
	SELECT b.* FROM BBSInfo b WHERE b.BBSID = BoardID;
END //

-- Adds a board (BoardID -1) or updates one; returns its ID.
CREATE PROCEDURE UpdateBBSInfo(OUT RETURN_VALUE INT, IN BoardID INT, IN BBSSubject VARCHAR(50), IN BBSTable VARCHAR(50),
	IN BBSHtml MEDIUMTEXT, IN BBSDisplayType TINYINT UNSIGNED, IN BBSImage VARCHAR(80), IN BBSRoles VARCHAR(50),
	IN BBSImageHeadName VARCHAR(40), IN BBSCssClassHead VARCHAR(20), IN BBSMessage VARCHAR(50),
	IN BBSMsgContent VARCHAR(50), IN BBSMsgDisplay BOOLEAN, IN BBSType TINYINT UNSIGNED,
	IN BBSPageNameContent VARCHAR(50), IN BBSPageNameEdit VARCHAR(50), IN BBSPageNameList VARCHAR(50),
	IN BBSPageNameReply VARCHAR(50), IN BBSPageNameWrite VARCHAR(50))
BEGIN
	IF BoardID = -1 THEN
		INSERT INTO BBSInfo (BBSSubject, BBSTable, BBSHtml, BBSDisplayType, BBSImage, BBSRoles, BBSImageHeadName,
			BBSCssClassHead, BBSMessage, BBSMsgContent, BBSMsgDisplay, BBSType, BBSPageNameContent, BBSPageNameEdit,
			BBSPageNameList, BBSPageNameReply, BBSPageNameWrite)
		VALUES (BBSSubject, BBSTable, BBSHtml, BBSDisplayType, BBSImage, BBSRoles, BBSImageHeadName, BBSCssClassHead,
			BBSMessage, BBSMsgContent, BBSMsgDisplay, BBSType, BBSPageNameContent, BBSPageNameEdit, BBSPageNameList,
			BBSPageNameReply, BBSPageNameWrite);
		SET RETURN_VALUE = LAST_INSERT_ID();
	ELSE
		UPDATE BBSInfo b SET b.BBSSubject = BBSSubject, b.BBSTable = BBSTable, b.BBSHtml = BBSHtml,
			b.BBSDisplayType = BBSDisplayType, b.BBSImage = BBSImage, b.BBSRoles = BBSRoles,
			b.BBSImageHeadName = BBSImageHeadName, b.BBSCssClassHead = BBSCssClassHead, b.BBSMessage = BBSMessage,
			b.BBSMsgContent = BBSMsgContent, b.BBSMsgDisplay = BBSMsgDisplay, b.BBSType = BBSType,
			b.BBSPageNameContent = BBSPageNameContent, b.BBSPageNameEdit = BBSPageNameEdit,
			b.BBSPageNameList = BBSPageNameList, b.BBSPageNameReply = BBSPageNameReply,
			b.BBSPageNameWrite = BBSPageNameWrite
		WHERE b.BBSID = BoardID;
		SET RETURN_VALUE = BoardID;
	END IF;
	CALL LactureCreateBoard(BBSTable);
END //

-- The newest TopCount posts in list order.
CREATE PROCEDURE SP_LACTURE_GET_Recent_List(IN TableName VARCHAR(50), IN TopCount CHAR(3))
BEGIN
	SET @lacture_sql = CONCAT('SELECT ID, Subject, TreeID, Writer, RegDate, GroupID, Content, Format FROM `',
		REPLACE(TableName, '`', '``'), '` ORDER BY `Order` DESC LIMIT ?');
	PREPARE s FROM @lacture_sql; EXECUTE s USING CAST(TRIM(TopCount) AS UNSIGNED); DEALLOCATE PREPARE s;
END //

-- Paging in two steps (BoardLactureDB.GetList): the count gives RecCount, PageCount and ASC_Count, the number of
-- posts from the first of page PAGE to the end of the list; the list takes those ASC_Count last posts and shows
-- the first ROW_COUNT of them. WhereClause: the caller's " where <column> Like '%x%' and ... " or ''.
CREATE PROCEDURE LactureListCount(IN TableName VARCHAR(50), IN WhereClause VARCHAR(200), IN PAGE INT,
	INOUT ROW_COUNT INT, OUT ASC_Count INT, OUT RecCount INT, OUT PageCount INT)
BEGIN
	SET @lacture_sql = CONCAT('SELECT COUNT(*) INTO @lacture_count FROM `', REPLACE(TableName, '`', '``'), '` ',
		IFNULL(WhereClause, ''));
	PREPARE s FROM @lacture_sql; EXECUTE s; DEALLOCATE PREPARE s;
	SET RecCount = @lacture_count;
	SET PageCount = CEILING(RecCount / ROW_COUNT);
	SET ASC_Count = GREATEST(RecCount - (PAGE - 1) * ROW_COUNT, 0);
END //

CREATE PROCEDURE LactureListPage(IN TableName VARCHAR(50), IN WhereClause VARCHAR(200), IN ASC_COUNT INT,
	IN ROW_COUNT INT)
BEGIN
	SET @lacture_sql = CONCAT('SELECT ID, Subject, Writer, Viewed, RegDate, Email, TreeID, GroupID, FileCount ',
		'FROM (SELECT * FROM `', REPLACE(TableName, '`', '``'), '` ', IFNULL(WhereClause, ''),
		' ORDER BY `Order` LIMIT ?) p ORDER BY `Order` DESC LIMIT ?');
	PREPARE s FROM @lacture_sql; EXECUTE s USING ASC_COUNT, ROW_COUNT; DEALLOCATE PREPARE s;
END //

CREATE PROCEDURE SP_LACTURE_BOARD_LIST_COUNT(IN PAGE INT, INOUT ROW_COUNT INT, OUT ASC_Count INT, OUT RecCount INT,
	OUT PageCount INT, IN TableName VARCHAR(50))
BEGIN
	CALL LactureListCount(TableName, '', PAGE, ROW_COUNT, ASC_Count, RecCount, PageCount);
END //

CREATE PROCEDURE SP_LACTURE_BOARD_LIST(IN ASC_COUNT INT, IN ROW_COUNT INT, IN TableName VARCHAR(50))
BEGIN
	CALL LactureListPage(TableName, '', ASC_COUNT, ROW_COUNT);
END //

CREATE PROCEDURE SP_LACTURE_BOARD_LIST_WITH_WHERE_COUNT(IN PAGE INT, INOUT ROW_COUNT INT, OUT ASC_Count INT,
	OUT RecCount INT, OUT PageCount INT, IN `Where` VARCHAR(200), IN TableName VARCHAR(50))
BEGIN
	CALL LactureListCount(TableName, `Where`, PAGE, ROW_COUNT, ASC_Count, RecCount, PageCount);
END //

CREATE PROCEDURE SP_LACTURE_BOARD_LIST_WITH_WHERE(IN ASC_COUNT INT, IN ROW_COUNT INT, IN WHERE_CLAUSE VARCHAR(200),
	IN TableName VARCHAR(50))
BEGIN
	CALL LactureListPage(TableName, WHERE_CLAUSE, ASC_COUNT, ROW_COUNT);
END //

-- The posts of one thread, in list order.
CREATE PROCEDURE SP_LACTURE_BOARD_LIST_BY_GroupID(IN GroupID INT, IN TableName VARCHAR(50))
BEGIN
	SET @lacture_sql = CONCAT('SELECT ID, Subject, Writer, Viewed, RegDate, Email, TreeID FROM `',
		REPLACE(TableName, '`', '``'), '` WHERE GroupID = ? ORDER BY `Order` DESC');
	PREPARE s FROM @lacture_sql; EXECUTE s USING GroupID; DEALLOCATE PREPARE s;
END //

-- One post: 0 Writer, 1 Subject, 2 RegDate, 3 Content, 4 Viewed, 5 Email, 6 Format, 7 UserIP, 8 FileCount,
-- 9 UserID, 10 UseAvatar, 11 AvatarExpression.
CREATE PROCEDURE SP_LACTURE_GET_CONTENT(IN ID BIGINT, IN TableName VARCHAR(50))
BEGIN
	SET @lacture_sql = CONCAT('SELECT Writer, Subject, RegDate, Content, Viewed, Email, Format, UserIP, FileCount, ',
		'UserID, UseAvatar, AvatarExpression FROM `', REPLACE(TableName, '`', '``'), '` WHERE ID = ?');
	PREPARE s FROM @lacture_sql; EXECUTE s USING ID; DEALLOCATE PREPARE s;
END //

CREATE PROCEDURE SP_LACTURE_GET_FILEINFO(IN ID BIGINT, IN TableName VARCHAR(50))
BEGIN
	SET @lacture_sql = CONCAT('SELECT blfFileName, blfSize FROM `', REPLACE(CONCAT(TableName, 'Files'), '`', '``'),
		'` WHERE blfPID = ? ORDER BY blfID');
	PREPARE s FROM @lacture_sql; EXECUTE s USING ID; DEALLOCATE PREPARE s;
END //

-- A new thread at the top of the list; returns the post's ID.
CREATE PROCEDURE SP_LACTURE_ADD_ROW(OUT RETURN_VALUE INT, IN SUBJECT VARCHAR(100), IN WRITER VARCHAR(20),
	IN UserID VARCHAR(12), IN EMAIL VARCHAR(40), IN CONTENT LONGTEXT, IN PASSWORD VARCHAR(12), IN USERIP VARCHAR(20),
	IN FORMAT TINYINT UNSIGNED, IN UseAvatar BOOLEAN, IN AvatarExpression TINYINT UNSIGNED, IN TableName VARCHAR(50),
	IN FILECOUNT TINYINT UNSIGNED)
BEGIN
	SET @lacture_sql = CONCAT('INSERT INTO `', REPLACE(TableName, '`', '``'), '` (GroupID, `Order`, TreeID, Subject, ',
		'Writer, UserID, Email, Content, Password, UserIP, Format, FileCount, UseAvatar, AvatarExpression) ',
		'SELECT IFNULL(MAX(GroupID), 0) + 1, IFNULL(MAX(`Order`), 0) + 1, 0, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? FROM `',
		REPLACE(TableName, '`', '``'), '`');
	PREPARE s FROM @lacture_sql;
	EXECUTE s USING SUBJECT, WRITER, UserID, EMAIL, CONTENT, IFNULL(PASSWORD, ''), USERIP, FORMAT, FILECOUNT,
		UseAvatar, AvatarExpression;
	DEALLOCATE PREPARE s;
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

CREATE PROCEDURE SP_LACTURE_MODIFY_ROW(IN ID BIGINT, IN SUBJECT VARCHAR(100), IN CONTENT LONGTEXT, IN USERIP VARCHAR(20),
	IN FORMAT TINYINT UNSIGNED, IN UseAvatar BOOLEAN, IN AvatarExpression TINYINT UNSIGNED, IN TableName VARCHAR(50),
	IN FILECOUNT TINYINT UNSIGNED)
BEGIN
	SET @lacture_sql = CONCAT('UPDATE `', REPLACE(TableName, '`', '``'), '` SET Subject = ?, Content = ?, UserIP = ?, ',
		'Format = ?, UseAvatar = ?, AvatarExpression = ?, FileCount = ? WHERE ID = ?');
	PREPARE s FROM @lacture_sql;
	EXECUTE s USING SUBJECT, CONTENT, USERIP, FORMAT, UseAvatar, AvatarExpression, FILECOUNT, ID;
	DEALLOCATE PREPARE s;
END //

-- A reply in the thread of post ID, just under it; returns the reply's ID.
CREATE PROCEDURE SP_LACTURE_INSERT_REPLY_ROW(OUT RETURN_VALUE INT, IN ID BIGINT, IN SUBJECT VARCHAR(100),
	IN WRITER VARCHAR(20), IN EMAIL VARCHAR(40), IN CONTENT LONGTEXT, IN UserID VARCHAR(20), IN USERIP VARCHAR(20),
	IN FORMAT TINYINT UNSIGNED, IN UseAvatar BOOLEAN, IN AvatarExpression TINYINT UNSIGNED, IN TableName VARCHAR(50),
	IN FILECOUNT TINYINT UNSIGNED)
BEGIN
	DECLARE t VARCHAR(110) DEFAULT CONCAT('`', REPLACE(TableName, '`', '``'), '`');
	SET @lacture_sql = CONCAT('SELECT GroupID, `Order`, TreeID INTO @lacture_group, @lacture_order, @lacture_tree FROM ',
		t, ' WHERE ID = ?');
	PREPARE s FROM @lacture_sql; EXECUTE s USING ID; DEALLOCATE PREPARE s;
	SET @lacture_sql = CONCAT('UPDATE ', t, ' SET `Order` = `Order` + 1 WHERE `Order` >= ?');
	PREPARE s FROM @lacture_sql; EXECUTE s USING @lacture_order; DEALLOCATE PREPARE s;
	SET @lacture_sql = CONCAT('INSERT INTO ', t, ' (GroupID, `Order`, TreeID, Subject, Writer, UserID, Email, Content, ',
		'UserIP, Format, FileCount, UseAvatar, AvatarExpression) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)');
	PREPARE s FROM @lacture_sql;
	EXECUTE s USING @lacture_group, @lacture_order, @lacture_tree + 1, SUBJECT, WRITER, UserID, EMAIL, CONTENT, USERIP,
		FORMAT, FILECOUNT, UseAvatar, AvatarExpression;
	DEALLOCATE PREPARE s;
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

-- Deletes post FeedID unless it has replies (the post under it is deeper): then returns -1.
CREATE PROCEDURE SP_LACTURE_BOARD_DELETE_ONE(OUT RETURN_VALUE INT, IN FeedID INT, IN FeedGroupID INT,
	IN TableName VARCHAR(50))
BEGIN
	DECLARE t VARCHAR(110) DEFAULT CONCAT('`', REPLACE(TableName, '`', '``'), '`');
	SET @lacture_order = NULL, @lacture_tree = NULL, @lacture_next = NULL;
	SET @lacture_sql = CONCAT('SELECT `Order`, TreeID INTO @lacture_order, @lacture_tree FROM ', t,
		' WHERE ID = ? AND GroupID = ?');
	PREPARE s FROM @lacture_sql; EXECUTE s USING FeedID, FeedGroupID; DEALLOCATE PREPARE s;
	SET @lacture_sql = CONCAT('SELECT TreeID INTO @lacture_next FROM ', t, ' WHERE `Order` < ? ORDER BY `Order` DESC LIMIT 1');
	PREPARE s FROM @lacture_sql; EXECUTE s USING @lacture_order; DEALLOCATE PREPARE s;
	IF @lacture_next > @lacture_tree THEN
		SET RETURN_VALUE = -1;
	ELSE
		SET @lacture_sql = CONCAT('DELETE FROM ', t, ' WHERE ID = ?');
		PREPARE s FROM @lacture_sql; EXECUTE s USING FeedID; DEALLOCATE PREPARE s;
		SET RETURN_VALUE = 1;
	END IF;
END //

CREATE PROCEDURE SP_LACTURE_INCREASE_VISTED(IN ID BIGINT, IN TableName VARCHAR(50))
BEGIN
	SET @lacture_sql = CONCAT('UPDATE `', REPLACE(TableName, '`', '``'), '` SET Viewed = Viewed + 1 WHERE ID = ?');
	PREPARE s FROM @lacture_sql; EXECUTE s USING ID; DEALLOCATE PREPARE s;
END //

CREATE PROCEDURE SP_LACTURE_SAVE_FRAG_BOARD_SETTING(IN moduleId INT, IN bbsId INT, IN fragBoardType TINYINT UNSIGNED,
	IN openWindowAtStart BOOLEAN)
BEGIN
	REPLACE INTO FragBoardSettings (ModuleID, bbsId, fragBoardType, openWindowAtStart)
	VALUES (moduleId, bbsId, fragBoardType, openWindowAtStart);
END //

CREATE PROCEDURE SP_LACTURE_DELETE_FRAG_BOARD_SETTING(IN moduleId INT)
BEGIN
	DELETE FROM FragBoardSettings WHERE FragBoardSettings.ModuleID = moduleId;
END //

CREATE PROCEDURE SP_LACTURE_GET_FRAG_BOARD_SETTING(IN ModuleID INT)
BEGIN
	SELECT f.fragBoardType, f.bbsId, f.openWindowAtStart FROM FragBoardSettings f WHERE f.ModuleID = ModuleID;
END //

DELIMITER ;

INSERT INTO BBSInfo (BBSID, BBSSubject, BBSTable, BBSHtml, BBSRoles, BBSType, BBSPageNameContent, BBSPageNameEdit,
	BBSPageNameList, BBSPageNameReply, BBSPageNameWrite) VALUES
	(1, '강좌 게시판', 'Lacture01', '', 'Administrators;', 0,
		'강좌게시판_내용', '강좌게시판_수정', '강좌게시판_목록', '강좌게시판_답변', '강좌게시판_쓰기'),
	(2, '클럽 공지사항', 'ClubMainAnnouncement01', '', 'Administrators;', 1,
		'클럽일반보드_내용', '클럽일반보드_수정', '클럽일반보드_목록', '클럽일반보드_답변', '클럽일반보드_쓰기');
CALL LactureCreateBoard('Lacture01');
CALL LactureCreateBoard('ClubMainAnnouncement01');

INSERT INTO Lacture01 (ID, GroupID, `Order`, TreeID, Subject, Writer, UserID, Email, Content, Format, RegDate) VALUES
	(1, 1, 2, 0, 'ASP.NET 강좌를 시작합니다', '관리자', 'admin', 'admin@127.0.0.1', '첫 강좌입니다.\n질문은 답글로 남겨 주세요.', 0, '2004-03-02 10:00:00'),
	(2, 1, 1, 1, '[Re]ASP.NET 강좌를 시작합니다', '회원', 'member', 'member@127.0.0.1', '잘 부탁드립니다.', 0, '2004-03-03 09:00:00'),
	(3, 2, 3, 0, 'HTML로 쓴 강좌', '관리자', 'admin', 'admin@127.0.0.1', '<b>굵은 글씨</b>로 쓴 <i>HTML</i> 본문입니다.', 1, '2004-03-05 11:00:00');
INSERT INTO ClubMainAnnouncement01 (ID, GroupID, `Order`, TreeID, Subject, Writer, UserID, Email, Content, Format, RegDate) VALUES
	(1, 1, 1, 0, '클럽 서비스를 시작합니다', '관리자', 'admin', 'admin@127.0.0.1', '누구나 클럽을 만들 수 있습니다.', 0, '2004-03-01 09:00:00');

-- == home, sign-in, joining, users, admin settings, announcements, contacts, documents ==
-- Users/Roles/GlobalSettings/ModuleSettings are the framework's tables; these procedures read and write them.
-- The home page's board fragment (module 14) is not output-cached: its popup links call a script the module registers
-- on the page, which a cached copy of the module would lack. It shows board 1 with popup links.
INSERT INTO FragBoardSettings (ModuleID, bbsId, fragBoardType, openWindowAtStart) VALUES (14, 1, 0, 0);

-- Addresses the joining page finds by the name of their dong (WebServices/Joining.asmx GetZipAddrs).
CREATE TABLE ZipCodes (
	ZipNumber	CHAR(7) NOT NULL,
	Dong		VARCHAR(50) NOT NULL,
	Address		VARCHAR(200) NOT NULL,
	KEY (Dong)
);

CREATE TABLE Announcements (
	ItemID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	ModuleID	INT NOT NULL,
	Title		VARCHAR(150) NOT NULL,
	Description	VARCHAR(2000) NOT NULL,
	CreatedDate	DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE Contacts (
	ItemID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	ModuleID	INT NOT NULL,
	Name		VARCHAR(50) NOT NULL,
	Role		VARCHAR(100) NOT NULL,
	Email		VARCHAR(100) NOT NULL,
	Contact1	VARCHAR(250) NOT NULL,
	Contact2	VARCHAR(250) NOT NULL
);

-- Stored documents (ViewDocument.aspx?DocumentId=N).
CREATE TABLE Documents (
	DocumentID	INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	FileName	VARCHAR(250) NOT NULL,
	ContentType	VARCHAR(50) NOT NULL,
	Content		LONGBLOB NOT NULL,
	ContentSize	INT NOT NULL
);

INSERT INTO ZipCodes VALUES
	('135-080', '역삼동', '서울시 강남구 역삼동'),
	('135-081', '역삼1동', '서울시 강남구 역삼1동'),
	('137-070', '서초동', '서울시 서초구 서초동'),
	('100-011', '충무로1가', '서울시 중구 충무로1가');

INSERT INTO Announcements (ModuleID, Title, Description, CreatedDate) VALUES
	(42, 'PelvoRa를 열었습니다', '강좌, 자료실, 클럽, 쇼핑, 메일을 쓸 수 있습니다.', '2004-03-01 09:00:00'),
	(42, '회원 가입 안내', '회원가입 페이지에서 가입하시면 메일과 마이페이지를 쓰실 수 있습니다.', '2004-03-02 09:00:00');

INSERT INTO Contacts (ModuleID, Name, Role, Email, Contact1, Contact2) VALUES
	(43, '관리자', '운영', 'admin@127.0.0.1', '02-000-0000', ''),
	(43, '회원', '강좌', 'member@127.0.0.1', '02-000-0001', '');

INSERT INTO Documents (FileName, ContentType, Content, ContentSize)
	SELECT d.FileName, d.ContentType, d.Content, LENGTH(d.Content)
	FROM (SELECT 'PelvoRa.txt' AS FileName, 'text/plain; charset=utf-8' AS ContentType,
		CAST('PelvoRa 이용 안내입니다.' AS BINARY) AS Content) d;

DELIMITER //

-- The user's ID when the ID and password fit (UsersDB.Login); no row otherwise.
CREATE PROCEDURE UserLogin(IN UserID VARCHAR(12), IN Password VARCHAR(20))
BEGIN
	SELECT u.UserID FROM Users u WHERE u.UserID = UserID AND u.Password = Password;
END //

CREATE PROCEDURE GetSingleUser(IN UserID VARCHAR(12))
BEGIN
	SELECT u.* FROM Users u WHERE u.UserID = UserID;
END //

CREATE PROCEDURE JoiningCountUserID(IN UserID VARCHAR(12))
BEGIN
	SELECT COUNT(*) FROM Users u WHERE u.UserID = UserID;
END //

CREATE PROCEDURE JoiningGetZipAddress(IN Dong VARCHAR(50))
BEGIN
	SELECT z.ZipNumber, z.Address FROM ZipCodes z WHERE z.Dong LIKE CONCAT(Dong, '%') ORDER BY z.ZipNumber;
END //

-- -1: the ID exists; -2: the resident number (Joomin) exists; 0: added.
CREATE PROCEDURE JoiningAddUser(OUT RETURN_VALUE INT, IN UserID VARCHAR(12), IN Name VARCHAR(20), IN Email VARCHAR(100),
	IN Password VARCHAR(20), IN Joomin CHAR(14), IN Birthday DATETIME, IN ZipNumber CHAR(7), IN Phone VARCHAR(20),
	IN Address1 VARCHAR(100), IN Address2 VARCHAR(100), IN UserDirectory VARCHAR(50))
BEGIN
	IF EXISTS (SELECT 1 FROM Users u WHERE u.UserID = UserID) THEN
		SET RETURN_VALUE = -1;
	ELSEIF EXISTS (SELECT 1 FROM Users u WHERE u.Joomin = Joomin) THEN
		SET RETURN_VALUE = -2;
	ELSE
		INSERT INTO Users (UserID, Password, Name, Email, Joomin, Birthday, ZipNumber, Phone, Address1, Address2, UserDirectory)
		VALUES (UserID, Password, Name, Email, Joomin, Birthday, ZipNumber, Phone, Address1, Address2, UserDirectory);
		SET RETURN_VALUE = 0;
	END IF;
END //

-- -2: the new resident number is another user's; 0: changed.
CREATE PROCEDURE JoiningModifyUserInfo(OUT RETURN_VALUE INT, IN UserID VARCHAR(12), IN Name VARCHAR(20),
	IN Email VARCHAR(100), IN Password VARCHAR(20), IN Joomin CHAR(14), IN Birthday DATETIME, IN ZipNumber CHAR(7),
	IN Phone VARCHAR(20), IN Address1 VARCHAR(100), IN Address2 VARCHAR(100), IN JoominChanged BOOLEAN)
BEGIN
	IF JoominChanged AND EXISTS (SELECT 1 FROM Users u WHERE u.Joomin = Joomin AND u.UserID <> UserID) THEN
		SET RETURN_VALUE = -2;
	ELSE
		UPDATE Users u SET u.Name = Name, u.Email = Email, u.Password = Password, u.Joomin = Joomin,
			u.Birthday = Birthday, u.ZipNumber = ZipNumber, u.Phone = Phone, u.Address1 = Address1,
			u.Address2 = Address2
		WHERE u.UserID = UserID;
		SET RETURN_VALUE = 0;
	END IF;
END //

CREATE PROCEDURE GetGlobalSetting(IN SettingName VARCHAR(50))
BEGIN
	SELECT g.SettingValue FROM GlobalSettings g WHERE g.SettingName = SettingName;
END //

CREATE PROCEDURE SaveGlobalSetting(IN SettingName VARCHAR(50), IN SettingValue TEXT)
BEGIN
	INSERT INTO GlobalSettings (SettingName, SettingValue) VALUES (SettingName, SettingValue)
	ON DUPLICATE KEY UPDATE SettingValue = VALUES(SettingValue);
END //

CREATE PROCEDURE GetPortalRoles(IN PortalID INT)
BEGIN
	SELECT r.RoleID, r.RoleName FROM Roles r WHERE r.PortalID = PortalID ORDER BY r.RoleID;
END //

CREATE PROCEDURE UpdateModuleSetting(IN ModuleID INT, IN SettingName VARCHAR(50), IN SettingValue VARCHAR(1500))
BEGIN
	INSERT INTO ModuleSettings (ModuleID, SettingName, SettingValue) VALUES (ModuleID, SettingName, SettingValue)
	ON DUPLICATE KEY UPDATE SettingValue = VALUES(SettingValue);
END //

CREATE PROCEDURE GetAnnouncements(IN ModuleID INT)
BEGIN
	SELECT a.Title, a.Description, a.CreatedDate FROM Announcements a WHERE a.ModuleID = ModuleID
	ORDER BY a.CreatedDate DESC;
END //

CREATE PROCEDURE GetContacts(IN ModuleID INT)
BEGIN
	SELECT c.Name, c.Role, c.Email, c.Contact1, c.Contact2 FROM Contacts c WHERE c.ModuleID = ModuleID
	ORDER BY c.ItemID;
END //

CREATE PROCEDURE GetDocumentContent(IN DocumentID INT)
BEGIN
	SELECT d.FileName, d.ContentType, d.Content, d.ContentSize FROM Documents d WHERE d.DocumentID = DocumentID;
END //

DELIMITER ;

-- == clubs ==
-- Clubs (ClubsDB; Clubs/*, Templates/ClubsTemplate01). A club belongs to a class (ClubClasses) and has members
-- (ClubUsers: Agreement 1 = member, 0 = waiting for the sysop's approval; withdrawing or being expelled deletes the
-- row), so Club_CheckClubUser returns 1 (member), 0 (waiting) or -1 (not a member). ClubsDB.CreateNewClub makes a
-- club with Club_NewClubInfoAdd (a name already used: RETURN_VALUE -1, nothing made), then five boards
-- (ClubsBoardInfo rows, SortOrder 0..4, Club_BoardInfoAdd) with their tables (Club_CreateBoardTable), the sysop as
-- first member (Club_UserJoin) and the folder /Clubs/ClubsDir/clubId_<id>/; RemoveClub undoes it (Club_DeleteClub,
-- Club_RemoveClubBoard).
--
-- Club boards (for BoardClubDB and its SP_Club_* procedures): board <ID> of ClubsBoardInfo keeps its posts in the
-- table TableName = FrontTableName of its club ('Club<clubId>_') + '01'..'05', and their attachments in
-- `<TableName>Files`; both are made by Club_CreateBoardTable:
--   <TableName>:      PID BIGINT AUTO_INCREMENT key; MID INT = the thread (PID of its first post); LinkID INT = the
--                     place in the list (lists show LinkID descending: a new post takes the highest LinkID + 1, a
--                     reply the place just under its parent, the rows below moving down one); TreeID INT = reply
--                     depth (0 = first post); Subject VARCHAR(100); Writer VARCHAR(20); UserID VARCHAR(20);
--                     Email VARCHAR(40); Content LONGTEXT; Password VARCHAR(12); UserIP VARCHAR(20);
--                     Format TINYINT UNSIGNED (0 text, 1 HTML); FileCount TINYINT UNSIGNED; UseAvatar BOOLEAN;
--                     AvatarExpression TINYINT UNSIGNED; Visited INT; RegDate DATETIME.
--                     ClubsDB.GetBoardListUsingTop reads PID, MID, Subject, Writer, Visited, RegDate by LinkID desc;
--                     BoardClubDB.GetSqlRecentSubject reads Subject, Writer, TreeID by LinkID desc.
--   <TableName>Files: blfID INT AUTO_INCREMENT key, blfPID BIGINT (the post), blfFileName CHAR(30), blfSize INT,
--                     blfContent LONGBLOB.
-- ClubsBoardInfo holds what SP_Club_GET_BOARD_INFO returns (ID, Subject, TableName, Html, DisplayType, Image,
-- ImageHeadName, CssClassHead, Type, PageName*); Type 0 일반, 1 공지사항, 2 가입인사, 3 탈퇴인사.
-- The club announcements (FragAnnouncements) are the posts of lecture board 2, table ClubMainAnnouncement01 (lecture boards' section).
CREATE TABLE ClubClasses (
	ID		INT NOT NULL PRIMARY KEY,
	Name		VARCHAR(50) NOT NULL,
	ImagePath	VARCHAR(100) NOT NULL
);

CREATE TABLE Clubs (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	Subject		VARCHAR(50) NOT NULL,
	ClassID		INT NOT NULL,
	PublicType	TINYINT UNSIGNED NOT NULL,		-- 0 Free, 1 공개, 2 비공개 (joining waits for the sysop)
	SysopID		VARCHAR(12) NOT NULL,
	ViceSysopIDs	VARCHAR(50) NOT NULL DEFAULT '',	-- ';'-separated
	IntroHtml	VARCHAR(500) NOT NULL,
	MainHtml	MEDIUMTEXT NOT NULL,			-- the home page's skin when SkinType is 0
	SkinType	TINYINT UNSIGNED NOT NULL DEFAULT 1,	-- n > 0: the n-th skin file of appSettings ClubSkinTypes
	FrontTableName	VARCHAR(30) NOT NULL DEFAULT '',
	CreatedDate	DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP
);

CREATE TABLE ClubUsers (
	ClubID			INT NOT NULL,
	UserID			VARCHAR(12) NOT NULL,
	SelfIntroduction	VARCHAR(300) NOT NULL,
	OpenInformations	VARCHAR(200) NOT NULL,		-- labels of appSettings ClubUserOpenInformations, ';'-separated
	Agreement		BOOLEAN NOT NULL,
	VisitedCount		INT NOT NULL DEFAULT 0,
	JoinDate		DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
	PRIMARY KEY (ClubID, UserID)
);

CREATE TABLE ClubsBoardInfo (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	ClubID		INT NOT NULL,
	SortOrder	INT NOT NULL,
	Subject		VARCHAR(50) NOT NULL,
	TableName	VARCHAR(50) NOT NULL,
	Html		MEDIUMTEXT NOT NULL,
	DisplayType	TINYINT UNSIGNED NOT NULL DEFAULT 0,
	Image		VARCHAR(80) NOT NULL DEFAULT '',
	ImageHeadName	VARCHAR(40) NOT NULL DEFAULT '',
	CssClassHead	VARCHAR(20) NOT NULL DEFAULT '',
	Type		TINYINT UNSIGNED NOT NULL DEFAULT 0,
	PageNameContent	VARCHAR(50) NOT NULL,
	PageNameEdit	VARCHAR(50) NOT NULL,
	PageNameList	VARCHAR(50) NOT NULL,
	PageNameReply	VARCHAR(50) NOT NULL,
	PageNameWrite	VARCHAR(50) NOT NULL,
	KEY (ClubID)
);

-- A club as the Club_GetClubList* procedures list it (ClubsMain, ClubClassList).
CREATE VIEW ClubList AS
	SELECT c.ID, c.Subject, c.ClassID, k.Name AS ClassName, c.PublicType, c.SysopID, c.CreatedDate, c.IntroHtml,
		(SELECT COUNT(*) FROM ClubUsers m WHERE m.ClubID = c.ID AND m.Agreement = 1) AS MemberCount
	FROM Clubs c JOIN ClubClasses k ON k.ID = c.ClassID;

-- The club side menu (Clubs/SubClubMenu: board choice kept in dlIdx2) above the member list and the board list.
INSERT INTO Modules VALUES
	(350, 35, 0, 'ContentPane', '/Clubs/SubClubMenu.ascx', 0, 'Administrators;'),
	(360, 36, 0, 'ContentPane', '/Clubs/SubClubMenu.ascx', 0, 'Administrators;');

DELIMITER //

CREATE PROCEDURE Club_NewClubInfoAdd(IN Subject VARCHAR(50), IN ClassID INT, IN PublicType TINYINT UNSIGNED,
	IN SysopID VARCHAR(12), IN IntroHtml VARCHAR(500), OUT FrontTableName VARCHAR(30), OUT RETURN_VALUE INT)
BEGIN
	IF EXISTS (SELECT 1 FROM Clubs c WHERE c.Subject = Subject) THEN
		SET RETURN_VALUE = -1;
	ELSE
		INSERT INTO Clubs (Subject, ClassID, PublicType, SysopID, IntroHtml, MainHtml)
		VALUES (Subject, ClassID, PublicType, SysopID, IntroHtml, '');
		SET RETURN_VALUE = LAST_INSERT_ID();
		SET FrontTableName = CONCAT('Club', RETURN_VALUE, '_');
		UPDATE Clubs c SET c.FrontTableName = FrontTableName WHERE c.ID = RETURN_VALUE;
	END IF;
END //

-- ClubID is -1 after a refused name: nothing is added.
CREATE PROCEDURE Club_BoardInfoAdd(IN ClubID INT, IN Subject VARCHAR(50), IN TableName VARCHAR(50), IN Html MEDIUMTEXT,
	IN DisplayType TINYINT UNSIGNED, IN Image VARCHAR(80), IN ImageHeadName VARCHAR(40), IN CssClassHead VARCHAR(20),
	IN Type TINYINT UNSIGNED, IN PageNameList VARCHAR(50), IN PageNameWrite VARCHAR(50), IN PageNameEdit VARCHAR(50),
	IN PageNameReply VARCHAR(50), IN PageNameContent VARCHAR(50), IN SortOrder INT)
BEGIN
	IF ClubID > 0 THEN
		INSERT INTO ClubsBoardInfo (ClubID, SortOrder, Subject, TableName, Html, DisplayType, Image, ImageHeadName,
			CssClassHead, Type, PageNameContent, PageNameEdit, PageNameList, PageNameReply, PageNameWrite)
		VALUES (ClubID, SortOrder, Subject, TableName, Html, DisplayType, Image, ImageHeadName, CssClassHead, Type,
			PageNameContent, PageNameEdit, PageNameList, PageNameReply, PageNameWrite);
	END IF;
END //

-- The post table and Files table of a board that Club_BoardInfoAdd added (the shape is described above).
CREATE PROCEDURE Club_CreateBoardTable(IN TableName VARCHAR(50))
BEGIN
	IF EXISTS (SELECT 1 FROM ClubsBoardInfo b WHERE b.TableName = TableName) THEN
		SET @club_sql = CONCAT('CREATE TABLE `', REPLACE(TableName, '`', '``'), '` (',
			'PID BIGINT NOT NULL AUTO_INCREMENT PRIMARY KEY, MID INT NOT NULL, LinkID INT NOT NULL, ',
			'TreeID INT NOT NULL DEFAULT 0, Subject VARCHAR(100) NOT NULL, Writer VARCHAR(20) NOT NULL, ',
			'UserID VARCHAR(20) NOT NULL DEFAULT '''', Email VARCHAR(40) NOT NULL DEFAULT '''', Content LONGTEXT NOT NULL, ',
			'Password VARCHAR(12) NOT NULL DEFAULT '''', UserIP VARCHAR(20) NOT NULL DEFAULT '''', ',
			'Format TINYINT UNSIGNED NOT NULL DEFAULT 0, FileCount TINYINT UNSIGNED NOT NULL DEFAULT 0, ',
			'UseAvatar BOOLEAN NOT NULL DEFAULT 0, AvatarExpression TINYINT UNSIGNED NOT NULL DEFAULT 0, ',
			'Visited INT NOT NULL DEFAULT 0, RegDate DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP, KEY (MID), KEY (LinkID))');
		PREPARE s FROM @club_sql; EXECUTE s; DEALLOCATE PREPARE s;
		SET @club_sql = CONCAT('CREATE TABLE `', REPLACE(CONCAT(TableName, 'Files'), '`', '``'), '` (',
			'blfID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, blfPID BIGINT NOT NULL, blfFileName CHAR(30) NOT NULL, ',
			'blfSize INT NOT NULL, blfContent LONGBLOB NOT NULL, KEY (blfPID))');
		PREPARE s FROM @club_sql; EXECUTE s; DEALLOCATE PREPARE s;
	END IF;
END //

CREATE PROCEDURE Club_UserJoin(IN ClubID INT, IN UserID VARCHAR(12), IN SelfIntroduction VARCHAR(300),
	IN OpenInformations VARCHAR(200), IN Agreement BOOLEAN)
BEGIN
	IF ClubID > 0 THEN
		INSERT INTO ClubUsers (ClubID, UserID, SelfIntroduction, OpenInformations, Agreement)
		VALUES (ClubID, UserID, SelfIntroduction, OpenInformations, Agreement);
	END IF;
END //

CREATE PROCEDURE Club_JoinClubUser(IN ClubID INT, IN UserID VARCHAR(12), IN SelfIntroduction VARCHAR(300),
	IN OpenInformations VARCHAR(200), IN Agreement BOOLEAN, OUT RETURN_VALUE INT)
BEGIN
	CALL Club_UserJoin(ClubID, UserID, SelfIntroduction, OpenInformations, Agreement);
	SET RETURN_VALUE = 1;
END //

CREATE PROCEDURE Club_CheckClubUser(IN ClubID INT, IN UserID VARCHAR(12), OUT RETURN_VALUE INT)
BEGIN
	DECLARE agreed BOOLEAN;
	SET agreed = (SELECT m.Agreement FROM ClubUsers m WHERE m.ClubID = ClubID AND m.UserID = UserID);
	SET RETURN_VALUE = IF(agreed IS NULL, -1, IF(agreed, 1, 0));
END //

-- 1 withdrawn, 0 not a member, -2 the sysop (who stays).
CREATE PROCEDURE Club_WithdrawalFromClub(IN ClubID INT, IN UserID VARCHAR(12), OUT RETURN_VALUE INT)
BEGIN
	IF EXISTS (SELECT 1 FROM Clubs c WHERE c.ID = ClubID AND c.SysopID = UserID) THEN
		SET RETURN_VALUE = -2;
	ELSE
		DELETE FROM ClubUsers WHERE ClubUsers.ClubID = ClubID AND ClubUsers.UserID = UserID;
		SET RETURN_VALUE = IF(ROW_COUNT() > 0, 1, 0);
	END IF;
END //

CREATE PROCEDURE Club_UserAgreement(IN ClubID INT, IN UserID VARCHAR(12))
BEGIN
	UPDATE ClubUsers m SET m.Agreement = 1 WHERE m.ClubID = ClubID AND m.UserID = UserID;
END //

CREATE PROCEDURE Club_UpdateMemberInfo(IN ClubID INT, IN UserID VARCHAR(12), IN SelfIntroduction VARCHAR(300),
	IN OpenInformations VARCHAR(200))
BEGIN
	UPDATE ClubUsers m SET m.SelfIntroduction = SelfIntroduction, m.OpenInformations = OpenInformations
	WHERE m.ClubID = ClubID AND m.UserID = UserID;
END //

CREATE PROCEDURE Club_UserVisitedCountIncrease(IN UserID VARCHAR(12), IN ClubID INT)
BEGIN
	UPDATE ClubUsers m SET m.VisitedCount = m.VisitedCount + 1 WHERE m.ClubID = ClubID AND m.UserID = UserID;
END //

-- The clubs the user belongs to (ClubsTemplate01's "my clubs", MyPage/MyPageMain).
CREATE PROCEDURE Club_GetUserClubs(IN UserID VARCHAR(12))
BEGIN
	SELECT c.ID AS ClubID, c.Subject, c.PublicType, m.JoinDate, m.VisitedCount
	FROM ClubUsers m JOIN Clubs c ON c.ID = m.ClubID
	WHERE m.UserID = UserID AND m.Agreement = 1
	ORDER BY c.Subject;
END //

-- The sysop's Name and Email come from Users; MemberCount counts the approved members.
CREATE PROCEDURE Club_GetClub(IN ClubID INT)
BEGIN
	SELECT c.Subject, c.SysopID, c.ViceSysopIDs, u.Name, u.Email,
		(SELECT COUNT(*) FROM ClubUsers m WHERE m.ClubID = c.ID AND m.Agreement = 1) AS MemberCount,
		c.CreatedDate, c.FrontTableName, c.IntroHtml, c.MainHtml, c.SkinType AS skinType, c.ClassID, c.PublicType
	FROM Clubs c LEFT JOIN Users u ON u.UserID = c.SysopID
	WHERE c.ID = ClubID;
END //

CREATE PROCEDURE Club_UpdateClub(IN ID INT, IN Subject VARCHAR(50), IN ClassID INT, IN PublicType TINYINT UNSIGNED,
	IN SysopID VARCHAR(12), IN ViceSysopIDs VARCHAR(50), IN IntroHtml VARCHAR(500), IN MainHtml MEDIUMTEXT,
	IN SkinType TINYINT UNSIGNED)
BEGIN
	UPDATE Clubs c SET c.Subject = Subject, c.ClassID = ClassID, c.PublicType = PublicType, c.SysopID = SysopID,
		c.ViceSysopIDs = ViceSysopIDs, c.IntroHtml = IntroHtml, c.MainHtml = MainHtml, c.SkinType = SkinType
	WHERE c.ID = ID;
END //

CREATE PROCEDURE Club_DeleteClub(IN ClubID INT)
BEGIN
	DELETE FROM ClubUsers WHERE ClubUsers.ClubID = ClubID;
	DELETE FROM ClubsBoardInfo WHERE ClubsBoardInfo.ClubID = ClubID;
	DELETE FROM Clubs WHERE Clubs.ID = ClubID;
END //

CREATE PROCEDURE Club_RemoveClubBoard(IN TableName VARCHAR(50))
BEGIN
	SET @club_sql = CONCAT('DROP TABLE IF EXISTS `', REPLACE(TableName, '`', '``'), '`, `',
		REPLACE(CONCAT(TableName, 'Files'), '`', '``'), '`');
	PREPARE s FROM @club_sql; EXECUTE s; DEALLOCATE PREPARE s;
END //

CREATE PROCEDURE Club_GetBoardList(IN ClubID INT)
BEGIN
	SELECT b.ID, b.Subject, b.Type, b.TableName FROM ClubsBoardInfo b WHERE b.ClubID = ClubID ORDER BY b.SortOrder;
END //

CREATE PROCEDURE Club_GetBoardBySortOrder(IN ClubID INT, IN SortOrder INT)
BEGIN
	SELECT b.TableName, b.ID AS id, b.Subject FROM ClubsBoardInfo b WHERE b.ClubID = ClubID AND b.SortOrder = SortOrder;
END //

CREATE PROCEDURE Club_UpdateBoardNameAndType(IN ID INT, IN Subject VARCHAR(50), IN Type TINYINT UNSIGNED)
BEGIN
	UPDATE ClubsBoardInfo b SET b.Subject = Subject, b.Type = Type WHERE b.ID = ID;
END //

-- The members (Agreement 1) with their Users row.
CREATE PROCEDURE Club_GetClubUserList(IN ClubID INT)
BEGIN
	SELECT m.UserID, u.Name, u.Email, m.JoinDate, m.VisitedCount
	FROM ClubUsers m JOIN Users u ON u.UserID = m.UserID
	WHERE m.ClubID = ClubID AND m.Agreement = 1
	ORDER BY m.JoinDate, m.UserID;
END //

CREATE PROCEDURE Club_GetWaitingUsers(IN ClubID INT)
BEGIN
	SELECT m.UserID, u.Name, m.SelfIntroduction, m.JoinDate
	FROM ClubUsers m JOIN Users u ON u.UserID = m.UserID
	WHERE m.ClubID = ClubID AND m.Agreement = 0
	ORDER BY m.JoinDate, m.UserID;
END //

-- One member (or one waiting to join); Email, birthday and Phone are the columns ClubUserOpenInformations names.
CREATE PROCEDURE Club_GetClubUserInfo(IN ClubID INT, IN UserID VARCHAR(12))
BEGIN
	SELECT u.Name, u.Email, u.Birthday AS birthday, u.Phone, m.OpenInformations, m.SelfIntroduction, m.Agreement
	FROM ClubUsers m JOIN Users u ON u.UserID = m.UserID
	WHERE m.ClubID = ClubID AND m.UserID = UserID;
END //

CREATE PROCEDURE Club_GetClassList()
BEGIN
	SELECT k.ID, k.Name, k.ImagePath FROM ClubClasses k ORDER BY k.ID;
END //

CREATE PROCEDURE Club_GetClass(IN ID INT)
BEGIN
	SELECT k.Name, k.ImagePath FROM ClubClasses k WHERE k.ID = ID;
END //

CREATE PROCEDURE Club_GetClubList(IN ClassID INT)
BEGIN
	SELECT l.* FROM ClubList l
	WHERE l.ClassID = ClassID
	ORDER BY l.Subject;
END //

CREATE PROCEDURE Club_GetClubListOrderByCreatedDate()
BEGIN
	SELECT l.* FROM ClubList l
	ORDER BY l.CreatedDate DESC, l.ID DESC
	LIMIT 10;
END //

CREATE PROCEDURE Club_GetClubListOrderByMemberCount()
BEGIN
	SELECT l.* FROM ClubList l
	ORDER BY l.MemberCount DESC, l.ID
	LIMIT 10;
END //

CREATE PROCEDURE Club_GetClubListWhereSubject(IN Subject VARCHAR(50))
BEGIN
	SELECT l.* FROM ClubList l
	WHERE l.Subject LIKE CONCAT('%', Subject, '%')
	ORDER BY l.Subject;
END //

CREATE PROCEDURE Club_GetClubListWhereIntroHtml(IN IntroHtml VARCHAR(50))
BEGIN
	SELECT l.* FROM ClubList l
	WHERE l.IntroHtml LIKE CONCAT('%', IntroHtml, '%')
	ORDER BY l.Subject;
END //

CREATE PROCEDURE Club_GetClubListWhereSysopId(IN SysopID VARCHAR(12))
BEGIN
	SELECT l.* FROM ClubList l
	WHERE l.SysopID = SysopID
	ORDER BY l.Subject;
END //

DELIMITER ;

-- Classes and three clubs of our own (Free, 공개, 비공개), each with its five boards and their tables; a few posts.
INSERT INTO ClubClasses VALUES
	(1, '컴퓨터/인터넷', '/Clubs/Images/ClubClass.gif'),
	(2, '문화/예술', '/Clubs/Images/ClubClass.gif'),
	(3, '스포츠/레저', '/Clubs/Images/ClubClass.gif');

INSERT INTO Clubs (ID, Subject, ClassID, PublicType, SysopID, ViceSysopIDs, IntroHtml, MainHtml, SkinType, FrontTableName, CreatedDate) VALUES
	(1, '닷넷 개발자 모임', 1, 0, 'admin', 'member;', 'ASP.NET과 C#을 함께 공부하는 모임입니다.', '', 1, 'Club1_', '2004-03-05 10:00:00'),
	(2, '주말 산행', 3, 1, 'member', '', '주말마다 가까운 산에 오릅니다.', '', 1, 'Club2_', '2004-03-10 10:00:00'),
	(3, '비밀 독서회', 2, 2, 'admin', '', '한 달에 한 권, 함께 읽고 이야기합니다.', '', 1, 'Club3_', '2004-03-15 10:00:00');

INSERT INTO ClubUsers (ClubID, UserID, SelfIntroduction, OpenInformations, Agreement, JoinDate) VALUES
	(1, 'admin', '모임을 만든 사람입니다.', '이메일', 1, '2004-03-05 10:00:00'),
	(1, 'member', 'C#을 배우고 있습니다.', '이메일;생일', 1, '2004-03-06 10:00:00'),
	(2, 'member', '산을 좋아합니다.', '', 1, '2004-03-10 10:00:00'),
	(3, 'admin', '', '', 1, '2004-03-15 10:00:00');

INSERT INTO ClubsBoardInfo (ClubID, SortOrder, Subject, TableName, Html, Type, PageNameContent, PageNameEdit,
	PageNameList, PageNameReply, PageNameWrite)
SELECT c.ID, n.i - 1, IF(n.i = 1, '공지사항', CONCAT('게시판', n.i)), CONCAT(c.FrontTableName, '0', n.i), '', IF(n.i = 1, 1, 0),
	'클럽보드_내용', '클럽보드_수정', '클럽보드_목록', '클럽보드_답변', '클럽보드_쓰기'
FROM Clubs c JOIN (SELECT 1 AS i UNION SELECT 2 UNION SELECT 3 UNION SELECT 4 UNION SELECT 5) n
ORDER BY c.ID, n.i;

DELIMITER //
BEGIN NOT ATOMIC
	FOR b IN (SELECT TableName FROM ClubsBoardInfo) DO
		CALL Club_CreateBoardTable(b.TableName);
	END FOR;
END //
DELIMITER ;

INSERT INTO Club1_01 (PID, MID, LinkID, TreeID, Subject, Writer, UserID, Email, Content, RegDate) VALUES
	(1, 1, 1, 0, '모임을 시작합니다', '관리자', 'admin', 'admin@127.0.0.1', '매주 금요일에 모입니다.', '2004-03-05 11:00:00');
INSERT INTO Club1_02 (PID, MID, LinkID, TreeID, Subject, Writer, UserID, Email, Content, RegDate) VALUES
	(1, 1, 2, 0, 'DataGrid 질문입니다', '회원', 'member', 'member@127.0.0.1', '페이지 넘기기는 어떻게 하나요?', '2004-03-06 11:00:00'),
	(2, 1, 1, 1, '[Re]DataGrid 질문입니다', '관리자', 'admin', 'admin@127.0.0.1', 'PageIndexChanged를 처리하세요.', '2004-03-06 12:00:00');

INSERT INTO ClubMainAnnouncement01 (ID, GroupID, `Order`, TreeID, Subject, Writer, UserID, Email, Content, Format, RegDate) VALUES
	(101, 101, 101, 0, '새 클럽 "닷넷 개발자 모임"이 열렸습니다', '관리자', 'admin', 'admin@127.0.0.1', '많이 참여해 주세요.', 0, '2004-03-05 12:00:00');

-- == my page, plans, short messages, avatars ==
-- MyPageDB: a user's plan of a day (DailyPlans: one row per user and day) and the short messages users send each
-- other (UserMessages; "new" messages are those received today).
CREATE TABLE DailyPlans (
	rtUserID	VARCHAR(12) NOT NULL,
	rtDate		DATETIME NOT NULL,
	rtNote		MEDIUMTEXT NOT NULL,
	PRIMARY KEY (rtUserID, rtDate)
);

CREATE TABLE UserMessages (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	ReciveUserID	VARCHAR(12) NOT NULL,
	SendUserID	VARCHAR(12) NOT NULL,
	Message		MEDIUMTEXT NOT NULL,
	RecivedDate	DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
	KEY (ReciveUserID)
);

-- AvatarDB: an avatar is the images of its items drawn in layers (z-index = LayerNum). An item sits at a position
-- (PositionID 30, 40, ...: its front images take layers PositionID+0..9 in /Avatar/ImageSource/Pos<PositionID>;
-- back images take layers 20..29 in /Avatar/ImageSource/Pos10, behind the body). Category 1 items make the default
-- avatar; categories 3 and 4 are sold on the avatar page. AvatarPositionMaps: the item AccessoryID depends on the
-- position PositionID (it goes when that position is emptied). AvatarPositionAction: picking an item at a position
-- empties the target position. The expression is drawn over the face (layer 35).
CREATE TABLE AvatarPositionDef (
	PositionID		INT NOT NULL PRIMARY KEY,
	Description		VARCHAR(50) NOT NULL,
	ExclusiveCircumference	BOOLEAN NOT NULL DEFAULT 0	-- the position is never left empty
);

CREATE TABLE AvatarCategory (
	ID		INT NOT NULL PRIMARY KEY,
	Subject		VARCHAR(50) NOT NULL
);

CREATE TABLE AvatarItems (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	ItemName	VARCHAR(50) NOT NULL,
	PositionID	INT NOT NULL,
	CategoryID	INT NOT NULL,
	Cost		INT NOT NULL DEFAULT 0,
	Sex		TINYINT UNSIGNED NOT NULL DEFAULT 0,	-- 0 공용, 1 남, 2 여
	ThumbnailImage	VARCHAR(150) NOT NULL DEFAULT ''
);

CREATE TABLE AvatarItemImages (
	ItemID		INT NOT NULL,
	LayerNum	INT NOT NULL,
	ImageName	VARCHAR(150) NOT NULL,
	KEY (ItemID)
);

CREATE TABLE AvatarPositionMaps (
	PositionID	INT NOT NULL,
	AccessoryID	INT NOT NULL
);

CREATE TABLE AvatarPositionAction (
	PositionID		INT NOT NULL,
	OccurrenceTime		VARCHAR(20) NOT NULL,
	Action			VARCHAR(20) NOT NULL,
	TargetCircumference	BOOLEAN NOT NULL DEFAULT 0,
	TargetPositionID	INT NOT NULL
);

CREATE TABLE UserAvatar (
	UserID		VARCHAR(12) NOT NULL,
	ItemID		INT NOT NULL,
	KEY (UserID)
);

CREATE TABLE AvatarExpression (
	ID		INT NOT NULL PRIMARY KEY,
	Description	VARCHAR(50) NOT NULL,
	LayerNum	INT NOT NULL,
	ImageName	VARCHAR(150) NOT NULL
);

INSERT INTO AvatarPositionDef VALUES
	(30, '몸', 1),
	(40, '머리', 0),
	(50, '상의', 0),
	(60, '하의', 0),
	(70, '한벌옷', 0),
	(80, '머리장식', 0);

INSERT INTO AvatarCategory VALUES
	(1, '기본'),
	(3, '옷'),
	(4, '소품');

INSERT INTO AvatarItems (ID, ItemName, PositionID, CategoryID, Cost, Sex, ThumbnailImage) VALUES
	(1, '기본 몸', 30, 1, 0, 0, '/Avatar/ImageSource/Pos30/item1.gif'),
	(2, '기본 머리', 40, 1, 0, 0, '/Avatar/ImageSource/Pos40/item1.gif'),
	(3, '기본 티셔츠', 50, 1, 0, 0, '/Avatar/ImageSource/Pos50/item1.gif'),
	(4, '기본 바지', 60, 1, 0, 0, '/Avatar/ImageSource/Pos60/item1.gif'),
	(5, '줄무늬 티셔츠', 50, 3, 100, 0, '/Avatar/ImageSource/Pos50/item2.gif'),
	(6, '청바지', 60, 3, 150, 0, '/Avatar/ImageSource/Pos60/item2.gif'),
	(7, '원피스', 70, 3, 300, 2, '/Avatar/ImageSource/Pos70/item1.gif'),
	(8, '긴 머리', 40, 4, 200, 2, '/Avatar/ImageSource/Pos40/item2.gif'),
	(9, '리본', 80, 4, 50, 2, '/Avatar/ImageSource/Pos80/item1.gif');

INSERT INTO AvatarItemImages VALUES
	(1, 30, '/Avatar/ImageSource/Pos30/item1.gif'),
	(2, 41, '/Avatar/ImageSource/Pos40/item1.gif'),
	(3, 51, '/Avatar/ImageSource/Pos50/item1.gif'),
	(4, 50, '/Avatar/ImageSource/Pos60/item1.gif'),
	(5, 51, '/Avatar/ImageSource/Pos50/item2.gif'),
	(6, 50, '/Avatar/ImageSource/Pos60/item2.gif'),
	(7, 71, '/Avatar/ImageSource/Pos70/item1.gif'),
	(8, 41, '/Avatar/ImageSource/Pos40/item2.gif'),
	(8, 25, '/Avatar/ImageSource/Pos10/item1.gif'),
	(9, 82, '/Avatar/ImageSource/Pos80/item1.gif');

INSERT INTO AvatarPositionMaps VALUES
	(40, 9);

INSERT INTO AvatarPositionAction VALUES
	(50, 'pick', 'remove', 0, 70),
	(60, 'pick', 'remove', 0, 70),
	(70, 'pick', 'remove', 0, 50),
	(70, 'pick', 'remove', 0, 60);

-- The administrator wears his own avatar; the member has none yet (the default one is drawn).
INSERT INTO UserAvatar VALUES
	('admin', 1),
	('admin', 8),
	('admin', 5),
	('admin', 6),
	('admin', 9);

-- ID 0 is 없음 (the code skips it); IDs equal the radio lists' positions.
INSERT INTO AvatarExpression VALUES
	(0, '없음', 0, ''),
	(1, '웃음', 35, '/Avatar/ImageSource/Expression/exp1.gif'),
	(2, '슬픔', 35, '/Avatar/ImageSource/Expression/exp2.gif'),
	(3, '화남', 35, '/Avatar/ImageSource/Expression/exp3.gif');

DELIMITER //

-- The plans of the month of Month (DailyPlanCalendar: ordinal 1 the day, 2 the note).
CREATE PROCEDURE MyPageReadMonthList(IN UserID VARCHAR(12), IN Month DATETIME)
BEGIN
	SELECT p.rtUserID, p.rtDate, p.rtNote
	FROM DailyPlans p
	WHERE p.rtUserID = UserID
		AND p.rtDate >= DATE_FORMAT(Month, '%Y-%m-01')
		AND p.rtDate < DATE_FORMAT(Month, '%Y-%m-01') + INTERVAL 1 MONTH
	ORDER BY p.rtDate;
END //

CREATE PROCEDURE MyPageGetDateContent(IN UserID VARCHAR(12), IN Date DATETIME)
BEGIN
	SELECT p.rtNote FROM DailyPlans p WHERE p.rtUserID = UserID AND p.rtDate = DATE(Date);
END //

CREATE PROCEDURE MyPageEnterContent(IN UserID VARCHAR(12), IN Date DATETIME, IN Note MEDIUMTEXT)
BEGIN
	INSERT INTO DailyPlans (rtUserID, rtDate, rtNote) VALUES (UserID, DATE(Date), Note)
		ON DUPLICATE KEY UPDATE rtNote = Note;
END //

CREATE PROCEDURE MyPageDeleteDate(OUT RETURN_VALUE INT, IN UserID VARCHAR(12), IN Date DATETIME)
BEGIN
	DELETE FROM DailyPlans WHERE DailyPlans.rtUserID = UserID AND DailyPlans.rtDate = DATE(Date);
	SET RETURN_VALUE = ROW_COUNT();
END //

CREATE PROCEDURE MyPageGetNewMessageCount(IN UserID VARCHAR(12))
BEGIN
	SELECT COUNT(*) FROM UserMessages m WHERE m.ReciveUserID = UserID AND m.RecivedDate >= CURDATE();
END //

CREATE PROCEDURE MyPageGetUserMessageList(IN UserID VARCHAR(12))
BEGIN
	SELECT m.ID, m.SendUserID, m.RecivedDate, m.Message, u.Name, u.Email
	FROM UserMessages m
		LEFT JOIN Users u ON u.UserID = m.SendUserID
	WHERE m.ReciveUserID = UserID
	ORDER BY m.ID DESC;
END //

-- -1 when no user has the ID ReciveUserID, else the new message's ID.
CREATE PROCEDURE MyPageSendUserMessage(OUT RETURN_VALUE INT, IN ReciveUserID VARCHAR(12), IN SendUserID VARCHAR(12),
	IN Message MEDIUMTEXT)
BEGIN
	IF NOT EXISTS (SELECT 1 FROM Users u WHERE u.UserID = ReciveUserID) THEN
		SET RETURN_VALUE = -1;
	ELSE
		INSERT INTO UserMessages (ReciveUserID, SendUserID, Message) VALUES (ReciveUserID, SendUserID, Message);
		SET RETURN_VALUE = LAST_INSERT_ID();
	END IF;
END //

CREATE PROCEDURE MyPageDeleteMessage(IN ID INT)
BEGIN
	DELETE FROM UserMessages WHERE UserMessages.ID = ID;
END //

-- Adds an item (ID -1) or updates one; returns its ID.
CREATE PROCEDURE UpdateAvatarItems(OUT RETURN_VALUE INT, IN ID INT, IN ItemName VARCHAR(50), IN PositionID INT,
	IN CategoryID INT, IN Cost DECIMAL(19,4), IN Sex TINYINT UNSIGNED, IN ThumbnailImage VARCHAR(150))
BEGIN
	IF ID = -1 THEN
		INSERT INTO AvatarItems (ItemName, PositionID, CategoryID, Cost, Sex, ThumbnailImage)
		VALUES (ItemName, PositionID, CategoryID, Cost, Sex, ThumbnailImage);
		SET RETURN_VALUE = LAST_INSERT_ID();
	ELSE
		UPDATE AvatarItems a SET a.ItemName = ItemName, a.PositionID = PositionID, a.CategoryID = CategoryID,
			a.Cost = Cost, a.Sex = Sex, a.ThumbnailImage = ThumbnailImage
		WHERE a.ID = ID;
		SET RETURN_VALUE = ID;
	END IF;
END //

CREATE PROCEDURE GetUserAvatar(IN UserID VARCHAR(12))
BEGIN
	SELECT i.LayerNum, i.ImageName
	FROM UserAvatar u
		JOIN AvatarItemImages i ON i.ItemID = u.ItemID
	WHERE u.UserID = UserID
	ORDER BY i.LayerNum;
END //

CREATE PROCEDURE GetDefaultAvatar()
BEGIN
	SELECT i.LayerNum, i.ImageName
	FROM AvatarItems a
		JOIN AvatarItemImages i ON i.ItemID = a.ID
	WHERE a.CategoryID = 1
	ORDER BY i.LayerNum;
END //

CREATE PROCEDURE GetAvatarExpression()
BEGIN
	SELECT e.ID, e.Description FROM AvatarExpression e ORDER BY e.ID;
END //

CREATE PROCEDURE GetAvatarExpressionItem(IN ID INT)
BEGIN
	SELECT e.LayerNum, e.ImageName FROM AvatarExpression e WHERE e.ID = ID;
END //

DELIMITER ;

-- == webmail ==
-- WebmailDB: a user's mails (WebmailMessages; MailBoxType 0 받은 편지함, 1 보낸 편지함, 2 지운 편지함; Viewed once
-- opened; MailSize in bytes, attachments included), their attachments (WebmailAttachFiles; the file is
-- /User/UserDir/<UserDirectory>/<UserID>/mail_file/<SavedFileName>), the read receipts of sent mails
-- (WebmailReceptionChecks; ReceptionDate is set when the receipt image in the mail is first fetched) and the address
-- book (AddressBook, read by WebmailDB's own SELECT * with the sort column the page picks). The sent-box copy and
-- mail arriving for a portal user (stubs/Smtp: user@DomainName) are both stored by WebmailDB.AddMail.
CREATE TABLE WebmailMessages (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	UserID		VARCHAR(12) NOT NULL,
	MailBoxType	TINYINT UNSIGNED NOT NULL,
	Subject		VARCHAR(200) NOT NULL,
	TextBody	LONGTEXT NOT NULL,
	HtmlBody	LONGTEXT NOT NULL,
	`From`		VARCHAR(100) NOT NULL,
	`To`		VARCHAR(2000) NOT NULL,
	Cc		VARCHAR(2000) NOT NULL,
	Bcc		VARCHAR(2000) NOT NULL,
	FileAttach	BOOLEAN NOT NULL DEFAULT 0,
	MailSize	INT NOT NULL,
	SentOn		VARCHAR(50) NOT NULL,
	Viewed		BOOLEAN NOT NULL DEFAULT 0,
	RegDate		DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
	KEY (UserID, MailBoxType)
);

CREATE TABLE WebmailAttachFiles (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	MailID		INT NOT NULL,
	FileName	VARCHAR(255) NOT NULL,
	SavedFileName	VARCHAR(255) NOT NULL,
	Size		INT NOT NULL,
	KEY (MailID)
);

CREATE TABLE WebmailReceptionChecks (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	UserID		VARCHAR(12) NOT NULL,
	Subject		VARCHAR(200) NOT NULL,
	`To`		VARCHAR(2000) NOT NULL,
	SentDate	DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
	ReceptionDate	DATETIME NULL,
	KEY (UserID)
);

CREATE TABLE AddressBook (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	UserID		VARCHAR(12) NOT NULL,
	Name		VARCHAR(20) NOT NULL,
	Email		VARCHAR(100) NOT NULL,
	FriendUserID	CHAR(12) NOT NULL,
	Phone		VARCHAR(20) NOT NULL,
	KEY (UserID)
);

INSERT INTO AddressBook (UserID, Name, Email, FriendUserID, Phone) VALUES
	('admin', '회원', 'member@127.0.0.1:8044', 'member', '02-000-0001');

DELIMITER //

CREATE PROCEDURE WebmailGetUserMailList(IN UserID VARCHAR(12), IN MailBoxType TINYINT UNSIGNED)
BEGIN
	SELECT m.ID, m.FileAttach, m.Viewed, m.Subject, m.`From`, m.MailSize, m.RegDate
	FROM WebmailMessages m
	WHERE m.UserID = UserID AND m.MailBoxType = MailBoxType
	ORDER BY m.ID DESC;
END //

CREATE PROCEDURE WebmailGetUserNetYetReadMailCount(IN UserID VARCHAR(12), IN MailBoxType TINYINT UNSIGNED)
BEGIN
	SELECT COUNT(*) FROM WebmailMessages m
	WHERE m.UserID = UserID AND m.MailBoxType = MailBoxType AND m.Viewed = 0;
END //

CREATE PROCEDURE WebmailGetUserMailCount(IN UserID VARCHAR(12), IN MailBoxType TINYINT UNSIGNED)
BEGIN
	SELECT COUNT(*) FROM WebmailMessages m WHERE m.UserID = UserID AND m.MailBoxType = MailBoxType;
END //

-- Bytes in all three boxes.
CREATE PROCEDURE WebmailUserMailTotalSize(IN UserID VARCHAR(12))
BEGIN
	SELECT IFNULL(SUM(m.MailSize), 0) FROM WebmailMessages m WHERE m.UserID = UserID;
END //

-- The mail, then its attachments.
CREATE PROCEDURE WebmailGetMailContent(IN ID VARCHAR(12))
BEGIN
	SELECT m.Subject, m.`From`, m.RegDate, m.HtmlBody, m.TextBody, m.`To` FROM WebmailMessages m WHERE m.ID = ID;
	SELECT f.FileName, f.SavedFileName, f.Size FROM WebmailAttachFiles f WHERE f.MailID = ID ORDER BY f.ID;
END //

CREATE PROCEDURE WebmailUserMailViewed(IN ID VARCHAR(12))
BEGIN
	UPDATE WebmailMessages m SET m.Viewed = 1 WHERE m.ID = ID;
END //

CREATE PROCEDURE WebmailMailBoxMove(IN ID INT, IN MailBoxType TINYINT UNSIGNED)
BEGIN
	UPDATE WebmailMessages m SET m.MailBoxType = MailBoxType WHERE m.ID = ID;
END //

CREATE PROCEDURE WebmailDeleteMail(IN ID INT, OUT RETURN_VALUE INT)
BEGIN
	DELETE FROM WebmailMessages WHERE WebmailMessages.ID = ID;
	SET RETURN_VALUE = ROW_COUNT();
END //

-- Called after WebmailDeleteMail: the saved names of the deleted mail's attachments, whose files go next; their
-- rows go with them.
CREATE PROCEDURE WebmailGetMailAttachedInfo(IN ID INT)
BEGIN
	SELECT f.SavedFileName FROM WebmailAttachFiles f WHERE f.MailID = ID;
	DELETE FROM WebmailAttachFiles
	WHERE WebmailAttachFiles.MailID = ID AND NOT EXISTS (SELECT 1 FROM WebmailMessages m WHERE m.ID = ID);
END //

CREATE PROCEDURE WebmailInsertMessage(OUT RETURN_VALUE INT, IN UserID VARCHAR(12), IN Subject VARCHAR(200),
	IN TextBody LONGTEXT, IN HtmlBody LONGTEXT, IN p_From VARCHAR(100), IN p_To VARCHAR(2000), IN Cc VARCHAR(2000),
	IN Bcc VARCHAR(2000), IN FileAttach BOOLEAN, IN MailSize INT, IN SentOn VARCHAR(50), IN MailBoxType TINYINT UNSIGNED)
BEGIN
	INSERT INTO WebmailMessages (UserID, MailBoxType, Subject, TextBody, HtmlBody, `From`, `To`, Cc, Bcc, FileAttach,
		MailSize, SentOn)
	VALUES (UserID, MailBoxType, Subject, TextBody, HtmlBody, p_From, p_To, Cc, Bcc, FileAttach, MailSize, SentOn);
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

CREATE PROCEDURE WebmailAddAttachFile(IN MailID INT, IN FileName VARCHAR(255), IN SavedFileName VARCHAR(255), IN Size INT)
BEGIN
	INSERT INTO WebmailAttachFiles (MailID, FileName, SavedFileName, Size) VALUES (MailID, FileName, SavedFileName, Size);
END //

CREATE PROCEDURE WebmailAddReceptionCheck(OUT RETURN_VALUE INT, IN UserID VARCHAR(12), IN Subject VARCHAR(200),
	IN p_To VARCHAR(2000))
BEGIN
	INSERT INTO WebmailReceptionChecks (UserID, Subject, `To`) VALUES (UserID, Subject, p_To);
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

-- The first fetch of the receipt image counts.
CREATE PROCEDURE WebmailSetReception(IN ID INT)
BEGIN
	UPDATE WebmailReceptionChecks r SET r.ReceptionDate = NOW() WHERE r.ID = ID AND r.ReceptionDate IS NULL;
END //

CREATE PROCEDURE WebmailGetReceptionCheckList(IN UserID VARCHAR(12))
BEGIN
	SELECT r.ID, r.Subject, r.`To`, r.SentDate, r.ReceptionDate
	FROM WebmailReceptionChecks r
	WHERE r.UserID = UserID
	ORDER BY r.ID DESC;
END //

CREATE PROCEDURE WebmailDeleteReception(IN ID INT)
BEGIN
	DELETE FROM WebmailReceptionChecks WHERE WebmailReceptionChecks.ID = ID;
END //

CREATE PROCEDURE AddAddressBook(OUT RETURN_VALUE INT, IN UserID VARCHAR(12), IN Name VARCHAR(20), IN Email VARCHAR(100),
	IN FriendUserID CHAR(12), IN Phone VARCHAR(20))
BEGIN
	INSERT INTO AddressBook (UserID, Name, Email, FriendUserID, Phone) VALUES (UserID, Name, Email, FriendUserID, Phone);
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

CREATE PROCEDURE DeleteAddressBook(IN ID INT)
BEGIN
	DELETE FROM AddressBook WHERE AddressBook.ID = ID;
END //

CREATE PROCEDURE GetOneAddressBook(IN ID INT)
BEGIN
	SELECT a.Name, a.Email, a.Phone, a.FriendUserID FROM AddressBook a WHERE a.ID = ID;
END //

CREATE PROCEDURE UpdateOneAddressBook(IN ID INT, IN Name VARCHAR(20), IN Email VARCHAR(100), IN Phone VARCHAR(20),
	IN FriendUserID VARCHAR(12))
BEGIN
	UPDATE AddressBook a SET a.Name = Name, a.Email = Email, a.Phone = Phone, a.FriendUserID = FriendUserID
	WHERE a.ID = ID;
END //

DELIMITER ;

-- == download board ==
-- DownloadDB. CategoryAspDotNet: the first row (anID -1) is the root, shown as "전체" in the list and left out of the
-- write/edit lists; a category's anID is its place in those lists, since DownloadWrite/DownloadEdit store and restore
-- ddlistCategory.SelectedIndex as dnCategory and DownloadList filters on dnCategory=anID. dnLanguage 0..3 (C#.NET,
-- VB.NET, Managed C++, Mixed), dnTarget 0..2 (초급자, 중급자, 고급자), dnRating 0..5 = the rounded average of the votes
-- (dnRatingTotal / dnVoteCount). The files are in 044_PelvoRa/src/NewStudy/DownloadBoard/UploadFiles/<dnID>/.
CREATE TABLE CategoryAspDotNet (
	anID		INT NOT NULL PRIMARY KEY,
	anCategory	VARCHAR(50) NOT NULL
);

CREATE TABLE DownloadBoard (
	dnID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	dnWriterID	VARCHAR(12) NOT NULL,
	dnWriterName	VARCHAR(20) NOT NULL,
	dnSubject	VARCHAR(100) NOT NULL,
	dnDescription	MEDIUMTEXT NOT NULL,
	dnFileName	VARCHAR(100) NOT NULL,
	dnRating	INT NOT NULL DEFAULT 0,
	dnRatingTotal	INT NOT NULL DEFAULT 0,
	dnVoteCount	INT NOT NULL DEFAULT 0,
	dnCommentCount	INT NOT NULL DEFAULT 0,
	dnRegDate	DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
	dnCategory	TINYINT UNSIGNED NOT NULL,
	dnLanguage	TINYINT UNSIGNED NOT NULL,
	dnTarget	TINYINT UNSIGNED NOT NULL,
	dnDownloadCount	INT NOT NULL DEFAULT 0
);

CREATE TABLE DownloadBoardComment (
	dcID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	dnID		INT NOT NULL,
	dcWriterName	VARCHAR(20) NOT NULL,
	dcComment	MEDIUMTEXT NOT NULL,
	dcRegDate	DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
	KEY (dnID)
);

INSERT INTO CategoryAspDotNet VALUES
	(-1, '전체'),
	(0, 'ASP.NET'),
	(1, 'Windows Forms'),
	(2, 'ADO.NET'),
	(3, '웹 서비스');

INSERT INTO DownloadBoard (dnID, dnWriterID, dnWriterName, dnSubject, dnDescription, dnFileName, dnRating, dnRatingTotal, dnVoteCount, dnCommentCount, dnRegDate, dnCategory, dnLanguage, dnTarget, dnDownloadCount) VALUES
	(1, 'admin', '관리자', 'DataGrid 페이지 나누기', 'DataGrid의 사용자 지정 페이징 예제입니다.
페이지에 붙여 쓰세요.', 'GridPaging.cs', 0, 0, 0, 1, '2004-03-02 10:00:00', 0, 0, 1, 3),
	(2, 'member', '회원', '폼에 그림 그리기', 'OnPaint에서 그리는 예제', 'Drawing.vb', 0, 0, 0, 0, '2004-03-03 10:00:00', 1, 1, 0, 0),
	(3, 'admin', '관리자', 'ADO.NET 트랜잭션', 'SqlTransaction으로 두 테이블을 함께 고칩니다.', 'Transaction.cs', 4, 8, 2, 0, '2004-03-04 10:00:00', 2, 0, 2, 5),
	(4, 'member', '회원', '웹 서비스 부르기', '프록시 클래스로 웹 서비스를 부릅니다.', 'CallService.vb', 0, 0, 0, 0, '2004-03-05 10:00:00', 3, 1, 1, 1),
	(5, 'admin', '관리자', 'DataSet 합치기', 'Merge로 두 DataSet을 합칩니다.', 'MergeDataSet.cs', 0, 0, 0, 0, '2004-03-06 10:00:00', 2, 0, 1, 0),
	(6, 'member', '회원', 'Managed C++ 래퍼', '네이티브 클래스를 감싸는 예제', 'Wrapper.cpp', 0, 0, 0, 0, '2004-03-07 10:00:00', 1, 2, 2, 0);

INSERT INTO DownloadBoardComment (dnID, dcWriterName, dcComment, dcRegDate) VALUES
	(1, '회원', '잘 쓰겠습니다.', '2004-03-02 12:00:00');

DELIMITER //

CREATE PROCEDURE DownloadCategoryList()
BEGIN
	SELECT c.anID, c.anCategory FROM CategoryAspDotNet c ORDER BY c.anID;
END //

CREATE PROCEDURE DownloadGetRecentSubject(IN Count INT)
BEGIN
	SELECT d.dnSubject, d.dnWriterName FROM DownloadBoard d ORDER BY d.dnID DESC LIMIT Count;
END //

-- Two result sets: the uploads (newest first) and their comments.
CREATE PROCEDURE DownloadGetAll()
BEGIN
	SELECT d.dnID, d.dnWriterID, d.dnWriterName, d.dnSubject, d.dnDescription, d.dnFileName, d.dnRating, d.dnVoteCount,
		d.dnCommentCount, d.dnRegDate, d.dnCategory, d.dnLanguage, d.dnTarget, d.dnDownloadCount
	FROM DownloadBoard d
	ORDER BY d.dnID DESC;
	SELECT c.dcID, c.dnID, c.dcWriterName, c.dcComment, c.dcRegDate
	FROM DownloadBoardComment c
	ORDER BY c.dcID;
END //

CREATE PROCEDURE DownloadAddNew(IN dnWriterID VARCHAR(12), IN dnWriterName VARCHAR(20), IN dnSubject VARCHAR(100),
	IN dnDescription MEDIUMTEXT, IN dnFileName VARCHAR(100), IN dnCategory TINYINT UNSIGNED,
	IN dnLanguage TINYINT UNSIGNED, IN dnTarget TINYINT UNSIGNED, OUT RETURN_VALUE INT)
BEGIN
	INSERT INTO DownloadBoard (dnWriterID, dnWriterName, dnSubject, dnDescription, dnFileName, dnCategory, dnLanguage, dnTarget)
	VALUES (dnWriterID, dnWriterName, dnSubject, dnDescription, dnFileName, dnCategory, dnLanguage, dnTarget);
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

-- dnFileName NULL keeps the file.
CREATE PROCEDURE DownloadUpdate(IN dnID INT, IN dnSubject VARCHAR(100), IN dnDescription MEDIUMTEXT,
	IN dnFileName VARCHAR(100), IN dnCategory TINYINT UNSIGNED, IN dnLanguage TINYINT UNSIGNED, IN dnTarget TINYINT UNSIGNED)
BEGIN
	UPDATE DownloadBoard d
	SET d.dnSubject = dnSubject, d.dnDescription = dnDescription, d.dnFileName = IFNULL(dnFileName, d.dnFileName),
		d.dnCategory = dnCategory, d.dnLanguage = dnLanguage, d.dnTarget = dnTarget
	WHERE d.dnID = dnID;
END //

-- -1: the upload has comments and stays.
CREATE PROCEDURE DownloadDelete(IN dnID INT, OUT RETURN_VALUE INT)
BEGIN
	IF EXISTS (SELECT 1 FROM DownloadBoardComment c WHERE c.dnID = dnID) THEN
		SET RETURN_VALUE = -1;
	ELSE
		DELETE FROM DownloadBoard WHERE DownloadBoard.dnID = dnID;
		SET RETURN_VALUE = 0;
	END IF;
END //

CREATE PROCEDURE DownloadIncDownloadCount(IN dnID INT)
BEGIN
	UPDATE DownloadBoard d SET d.dnDownloadCount = d.dnDownloadCount + 1 WHERE d.dnID = dnID;
END //

CREATE PROCEDURE DownloadAddReview(IN dnID INT, IN dcComment MEDIUMTEXT, IN dcWriterName VARCHAR(20))
BEGIN
	INSERT INTO DownloadBoardComment (dnID, dcWriterName, dcComment) VALUES (dnID, dcWriterName, dcComment);
	UPDATE DownloadBoard d SET d.dnCommentCount = d.dnCommentCount + 1 WHERE d.dnID = dnID;
END //

-- The assignments run left to right: the average takes the new total and count.
CREATE PROCEDURE DownloadAddVote(IN dnID INT, IN Rating INT)
BEGIN
	UPDATE DownloadBoard d
	SET d.dnRatingTotal = d.dnRatingTotal + Rating, d.dnVoteCount = d.dnVoteCount + 1,
		d.dnRating = ROUND(d.dnRatingTotal / d.dnVoteCount)
	WHERE d.dnID = dnID;
END //

DELIMITER ;

-- == shop ==
-- ShopDB: categories (ShopCategoryTop with their sub-categories ShopCategoryIndex, whose products are listed),
-- brands, products (prices in whole won; the *ImageGenerated/*ImageTail pairs record the composed badge images
-- ProdImg{S|M}_NNNNN<kind><tail>.gif that ShopMethods writes; they are cleared when the product or that kind's
-- badge settings change, so the badge is composed again), option types (ShopOptions) with their values
-- (ShopOptionDefs, in SortOrder) and the option types each product offers, reviews, the cart (CartID = user
-- name, or the Shop_CartID cookie's GUID for guests; ShopCartOptions holds the chosen option values) and the
-- badge settings of kind S (sale), B (best), R (recommended). Best products: the most sold (SellCount).
-- Product images: 044_PelvoRa/src/Shop/Images/Products/ProdImg{S,M,L}_NNNNN.jpg.
CREATE TABLE ShopCategoryTop (
	ID		INT NOT NULL PRIMARY KEY,
	Name		VARCHAR(50) NOT NULL,
	ImageNameMenu	VARCHAR(100) NOT NULL DEFAULT '',
	SortOrder	INT NOT NULL
);

CREATE TABLE ShopCategoryIndex (
	ID		INT NOT NULL PRIMARY KEY,
	TopID		INT NOT NULL,
	Name		VARCHAR(50) NOT NULL,
	ImageNameMenu	VARCHAR(100) NOT NULL DEFAULT '',
	SortOrder	INT NOT NULL
);

CREATE TABLE ShopBrands (
	ID		INT NOT NULL PRIMARY KEY,
	Name		VARCHAR(50) NOT NULL
);

CREATE TABLE ShopProducts (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	IndexID		INT NOT NULL,
	Name		VARCHAR(40) NOT NULL,
	Description	LONGTEXT NOT NULL,
	Price		INT NOT NULL,
	DiscountPercent	INT NOT NULL DEFAULT 0,
	Absence		BOOLEAN NOT NULL DEFAULT 0,
	Recommendation	TINYINT UNSIGNED NOT NULL DEFAULT 0,
	BrandID		INT NOT NULL,
	Weight		INT NOT NULL,
	Stone		VARCHAR(50) NOT NULL,
	SellCount	INT NOT NULL DEFAULT 0,
	BestImageGenerated	BOOLEAN NOT NULL DEFAULT 0,
	SaleImageGenerated	BOOLEAN NOT NULL DEFAULT 0,
	RecomImageGenerated	BOOLEAN NOT NULL DEFAULT 0,
	BestImageTail	CHAR(18) NOT NULL DEFAULT '',
	SaleImageTail	CHAR(18) NOT NULL DEFAULT '',
	RecomImageTail	CHAR(18) NOT NULL DEFAULT '',
	KEY (IndexID)
);

CREATE TABLE ShopOptions (
	ID		INT NOT NULL PRIMARY KEY,
	Subject		VARCHAR(50) NOT NULL
);

CREATE TABLE ShopOptionDefs (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	OptionID	INT NOT NULL,
	`Text`		VARCHAR(150) NOT NULL,
	`Value`		VARCHAR(50) NOT NULL DEFAULT '',
	SortOrder	INT NOT NULL,
	KEY (OptionID)
);

CREATE TABLE ShopProductOptions (
	ProductID	INT NOT NULL,
	OptionID	INT NOT NULL,
	PRIMARY KEY (ProductID, OptionID)
);

CREATE TABLE ShopReviews (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	ProductID	INT NOT NULL,
	UserID		VARCHAR(12) NOT NULL,
	UserName	VARCHAR(20) NOT NULL,
	Comments	TEXT NOT NULL,
	RegDate		DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
	KEY (ProductID)
);

CREATE TABLE ShopCart (
	ID		INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	CartID		VARCHAR(50) NOT NULL,
	Quantity	INT NOT NULL,
	ProductID	INT NOT NULL,
	KEY (CartID)
);

CREATE TABLE ShopCartOptions (
	ShopCartID	INT NOT NULL,
	OptionID	INT NOT NULL,
	KEY (ShopCartID)
);

CREATE TABLE ShopDaltavanImageInfo (
	Kind		CHAR(1) NOT NULL PRIMARY KEY,
	appendString	VARCHAR(50) NOT NULL,
	stringPlace	INT NOT NULL,
	stringColor	VARCHAR(30) NOT NULL,
	stringFont	VARCHAR(50) NOT NULL,
	stringSize	INT NOT NULL,
	overImage	VARCHAR(50) NOT NULL,
	overCoordX	INT NOT NULL,
	overCoordY	INT NOT NULL,
	overRotate	INT NOT NULL,
	overAlpha	INT NOT NULL,
	overPercent	INT NOT NULL,
	overStringPosX	INT NOT NULL,
	overStringPosY	INT NOT NULL,
	overStringHAuto	BOOLEAN NOT NULL,
	overStringVAuto	BOOLEAN NOT NULL,
	originalSize	INT NOT NULL
);

INSERT INTO ShopCategoryTop VALUES
	(1, '주얼리', '', 1),
	(2, '시계', '', 2);

INSERT INTO ShopCategoryIndex VALUES
	(1, 1, '반지', '', 1),
	(2, 1, '목걸이', '', 2),
	(3, 1, '귀걸이', '', 3),
	(4, 2, '남성 시계', '', 1),
	(5, 2, '여성 시계', '', 2);

INSERT INTO ShopBrands VALUES
	(1, '펠보라'),
	(2, '루미에르');

-- 1 and 5 are on sale, 2, 6 and 10 sell best, 3, 4 and 8 are recommended; 7 and 9 have no badge.
INSERT INTO ShopProducts (ID, IndexID, Name, Description, Price, DiscountPercent, Recommendation, BrandID, Weight, Stone, SellCount) VALUES
	(1, 1, '솔리테어 반지', '다이아몬드 하나를 올린 반지', 350000, 10, 0, 1, 3, '다이아몬드', 0),
	(2, 1, '커플 반지', '둘이 나누어 끼는 반지', 120000, 0, 0, 2, 4, '큐빅', 50),
	(3, 1, '진주 반지', '담수 진주 반지', 89000, 0, 3, 1, 3, '진주', 0),
	(4, 1, '루비 반지', '루비 반지', 210000, 0, 2, 1, 3, '루비', 0),
	(5, 1, '에메랄드 반지', '에메랄드 반지', 260000, 20, 0, 2, 3, '에메랄드', 0),
	(6, 1, '실버 반지', '은 반지', 39000, 0, 0, 2, 5, '없음', 30),
	(7, 1, '토파즈 반지', '토파즈 반지', 99000, 0, 0, 1, 3, '토파즈', 0),
	(8, 1, '오팔 반지', '오팔 반지', 150000, 0, 1, 1, 3, '오팔', 0),
	(9, 1, '사파이어 반지', '사파이어 반지', 310000, 0, 0, 2, 3, '사파이어', 0),
	(10, 2, '하트 목걸이', '하트 모양 목걸이', 75000, 0, 0, 1, 6, '큐빅', 20);

INSERT INTO ShopOptions VALUES
	(1, '반지 호수'),
	(2, '포장');

INSERT INTO ShopOptionDefs (ID, OptionID, `Text`, `Value`, SortOrder) VALUES
	(1, 1, '9호', '9', 1),
	(2, 1, '11호', '11', 2),
	(3, 1, '13호', '13', 3),
	(4, 2, '기본 포장', '0', 1),
	(5, 2, '선물 포장', '1', 2);

INSERT INTO ShopProductOptions VALUES
	(1, 1), (1, 2), (2, 1), (3, 1), (4, 1), (5, 1), (6, 1), (7, 1), (8, 1), (9, 1), (10, 2);

INSERT INTO ShopReviews (ProductID, UserID, UserName, Comments) VALUES
	(1, 'member', '회원', '반짝반짝 예뻐요.');

-- Badges: overlays /Shop/Images/{Sale|Best|Recom}/Over1.gif at (190, 240) of the 300-pixel sample, the sale badge
-- with the discount and '%' in NanumGothic.
INSERT INTO ShopDaltavanImageInfo VALUES
	('S', '%', 0, 'White', 'NanumGothic', 25, 'Over1.gif', 190, 240, 0, 90, 100, -1, -1, 1, 1, 300),
	('B', '', -1, '', '', -1, 'Over1.gif', 190, 240, 0, 90, 100, -1, -1, 0, 0, 300),
	('R', '', -1, '', '', -1, 'Over1.gif', 190, 240, 0, 90, 100, -1, -1, 0, 0, 300);

DELIMITER //

CREATE PROCEDURE Shop_GetCategoryTopList()
BEGIN
	SELECT t.ID, t.Name, t.ImageNameMenu FROM ShopCategoryTop t ORDER BY t.SortOrder;
END //

CREATE PROCEDURE Shop_GetCategoryIndexList(IN TopID INT)
BEGIN
	SELECT c.ID, c.Name, c.ImageNameMenu FROM ShopCategoryIndex c WHERE c.TopID = TopID ORDER BY c.SortOrder;
END //

CREATE PROCEDURE Shop_GetBrandList()
BEGIN
	SELECT b.ID, b.Name FROM ShopBrands b ORDER BY b.ID;
END //

-- The columns of a product in a list (newest first), with those ShopMethods needs for the badge image.
CREATE PROCEDURE Shop_GetProductListByIndexId(IN IndexID INT)
BEGIN
	SELECT p.ID, p.Name, p.Price, p.DiscountPercent, p.Absence, p.Recommendation,
		p.BestImageGenerated, p.SaleImageGenerated, p.RecomImageGenerated,
		p.BestImageTail, p.SaleImageTail, p.RecomImageTail
	FROM ShopProducts p
	WHERE p.IndexID = IndexID
	ORDER BY p.ID DESC;
END //

CREATE PROCEDURE Shop_GetBestProdectList()
BEGIN
	SELECT p.ID, p.Name, p.Price, p.DiscountPercent, p.Absence, p.Recommendation,
		p.BestImageGenerated, p.SaleImageGenerated, p.RecomImageGenerated,
		p.BestImageTail, p.SaleImageTail, p.RecomImageTail
	FROM ShopProducts p
	WHERE p.SellCount > 0
	ORDER BY p.SellCount DESC, p.ID
	LIMIT 4;
END //

CREATE PROCEDURE Shop_GetRecommendationList(IN COUNT INT)
BEGIN
	SELECT p.ID, p.Name, p.Price, p.DiscountPercent, p.Absence, p.Recommendation,
		p.BestImageGenerated, p.SaleImageGenerated, p.RecomImageGenerated,
		p.BestImageTail, p.SaleImageTail, p.RecomImageTail
	FROM ShopProducts p
	WHERE p.Recommendation > 0
	ORDER BY p.Recommendation DESC, p.ID
	LIMIT COUNT;
END //

CREATE PROCEDURE Shop_GetProduct(IN ID INT)
BEGIN
	SELECT p.ID, p.IndexID, p.Name, p.Description, p.Price, p.DiscountPercent, p.Absence, p.Recommendation,
		p.BrandID, b.Name AS BrandName, p.Weight, p.Stone,
		p.BestImageGenerated, p.SaleImageGenerated, p.RecomImageGenerated,
		p.BestImageTail, p.SaleImageTail, p.RecomImageTail
	FROM ShopProducts p
		LEFT JOIN ShopBrands b ON b.ID = p.BrandID
	WHERE p.ID = ID;
END //

-- The new product's ID is the return value (the image files are named by it).
CREATE PROCEDURE Shop_AddProduct(IN IndexID INT, IN Name VARCHAR(40), IN Description LONGTEXT, IN Price INT,
	IN DiscountPercent INT, IN Absence BOOLEAN, IN BrandID INT, IN Weight INT, IN Stone VARCHAR(50),
	OUT RETURN_VALUE INT)
BEGIN
	INSERT INTO ShopProducts (IndexID, Name, Description, Price, DiscountPercent, Absence, BrandID, Weight, Stone)
	VALUES (IndexID, Name, Description, Price, DiscountPercent, Absence, BrandID, Weight, Stone);
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

CREATE PROCEDURE Shop_UpdateProduct(IN ID INT, IN Name VARCHAR(40), IN Description LONGTEXT, IN Price INT,
	IN DiscountPercent INT, IN Absence BOOLEAN, IN BrandID INT, IN Weight INT, IN Stone VARCHAR(50))
BEGIN
	UPDATE ShopProducts p
	SET p.Name = Name, p.Description = Description, p.Price = Price, p.DiscountPercent = DiscountPercent,
		p.Absence = Absence, p.BrandID = BrandID, p.Weight = Weight, p.Stone = Stone,
		p.BestImageGenerated = 0, p.SaleImageGenerated = 0, p.RecomImageGenerated = 0
	WHERE p.ID = ID;
END //

CREATE PROCEDURE Shop_DeleteProduct(IN ProductID INT)
BEGIN
	DELETE FROM ShopReviews WHERE ShopReviews.ProductID = ProductID;
	DELETE FROM ShopProductOptions WHERE ShopProductOptions.ProductID = ProductID;
	DELETE FROM ShopProducts WHERE ShopProducts.ID = ProductID;
END //

CREATE PROCEDURE Shop_GetReviewList(IN ProductID INT)
BEGIN
	SELECT r.ID, r.UserID, r.UserName, r.Comments, r.RegDate
	FROM ShopReviews r
	WHERE r.ProductID = ProductID
	ORDER BY r.ID DESC;
END //

CREATE PROCEDURE Shop_AddReview(IN ProductID INT, IN UserID VARCHAR(12), IN UserName VARCHAR(20), IN Comments TEXT)
BEGIN
	INSERT INTO ShopReviews (ProductID, UserID, UserName, Comments) VALUES (ProductID, UserID, UserName, Comments);
END //

-- The option types a product offers (ShopProdDetail shows one list of values for each).
CREATE PROCEDURE Shop_GetProductOptList(IN ProdID INT)
BEGIN
	SELECT po.OptionID AS OptionId, o.Subject
	FROM ShopProductOptions po
		JOIN ShopOptions o ON o.ID = po.OptionID
	WHERE po.ProductID = ProdID
	ORDER BY o.ID;
END //

CREATE PROCEDURE Shop_GetProductOptionList()
BEGIN
	SELECT o.ID, o.Subject FROM ShopOptions o ORDER BY o.ID;
END //

CREATE PROCEDURE Shop_GetProductOptionDefList(IN OptionID INT)
BEGIN
	SELECT d.ID, d.`Text`, d.`Value`
	FROM ShopOptionDefs d
	WHERE d.OptionID = OptionID
	ORDER BY d.SortOrder, d.ID;
END //

-- A new value goes last.
CREATE PROCEDURE Shop_AddProductOptDef(IN OptionID INT, IN Text VARCHAR(150))
BEGIN
	INSERT INTO ShopOptionDefs (OptionID, `Text`, SortOrder)
	SELECT OptionID, Text, COALESCE(MAX(d.SortOrder), 0) + 1 FROM ShopOptionDefs d WHERE d.OptionID = OptionID;
END //

CREATE PROCEDURE Shop_UpdateProductOptDef(IN ID INT, IN Text VARCHAR(150))
BEGIN
	UPDATE ShopOptionDefs d SET d.`Text` = Text WHERE d.ID = ID;
END //

CREATE PROCEDURE Shop_UpdateProductOptDefOrder(IN ID INT, IN SortOrder INT)
BEGIN
	UPDATE ShopOptionDefs d SET d.SortOrder = SortOrder WHERE d.ID = ID;
END //

CREATE PROCEDURE Shop_DeleteProductOptDef(IN ID INT)
BEGIN
	DELETE FROM ShopOptionDefs WHERE ShopOptionDefs.ID = ID;
END //

-- The cart row's ID is the return value (its options are added to it).
CREATE PROCEDURE Shop_AddShoppingCart(IN CartID VARCHAR(50), IN Quantity INT, IN ProductID INT, OUT RETURN_VALUE INT)
BEGIN
	INSERT INTO ShopCart (CartID, Quantity, ProductID) VALUES (CartID, Quantity, ProductID);
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

CREATE PROCEDURE Shop_AddShoppingCartOption(IN ShopCartID INT, IN OptionID INT)
BEGIN
	INSERT INTO ShopCartOptions (ShopCartID, OptionID) VALUES (ShopCartID, OptionID);
END //

CREATE PROCEDURE Shop_GetDaltavanImageInfo(IN Kind CHAR(1))
BEGIN
	SELECT d.appendString, d.stringPlace, d.stringColor, d.stringFont, d.stringSize, d.overImage,
		d.overCoordX, d.overCoordY, d.overRotate, d.overAlpha, d.overPercent,
		d.overStringPosX, d.overStringPosY, d.overStringHAuto, d.overStringVAuto, d.originalSize
	FROM ShopDaltavanImageInfo d
	WHERE d.Kind = Kind;
END //

-- New settings of a kind: every product's badge of that kind is composed again.
CREATE PROCEDURE Shop_SaveDaltavanImageInfo(IN kind CHAR(1), IN appendString VARCHAR(50), IN stringPlace INT,
	IN stringColor VARCHAR(30), IN stringFont VARCHAR(50), IN stringSize INT, IN overImage VARCHAR(50),
	IN overCoordX INT, IN overCoordY INT, IN overRotate INT, IN overAlpha INT, IN overPercent INT,
	IN overStringPosX INT, IN overStringPosY INT, IN overStringHAuto BOOLEAN, IN overStringVAuto BOOLEAN,
	IN originalSize INT)
BEGIN
	REPLACE INTO ShopDaltavanImageInfo VALUES (kind, appendString, stringPlace, stringColor, stringFont, stringSize,
		overImage, overCoordX, overCoordY, overRotate, overAlpha, overPercent, overStringPosX, overStringPosY,
		overStringHAuto, overStringVAuto, originalSize);
	IF kind = 'S' THEN
		UPDATE ShopProducts p SET p.SaleImageGenerated = 0;
	ELSEIF kind = 'B' THEN
		UPDATE ShopProducts p SET p.BestImageGenerated = 0;
	ELSE
		UPDATE ShopProducts p SET p.RecomImageGenerated = 0;
	END IF;
END //

CREATE PROCEDURE Shop_UpdateDaltavanGenerated(IN ID INT, IN Kind CHAR(1), IN ImageTail CHAR(18))
BEGIN
	UPDATE ShopProducts p
	SET p.SaleImageGenerated = IF(Kind = 'S', 1, p.SaleImageGenerated),
		p.SaleImageTail = IF(Kind = 'S', ImageTail, p.SaleImageTail),
		p.BestImageGenerated = IF(Kind = 'B', 1, p.BestImageGenerated),
		p.BestImageTail = IF(Kind = 'B', ImageTail, p.BestImageTail),
		p.RecomImageGenerated = IF(Kind = 'R', 1, p.RecomImageGenerated),
		p.RecomImageTail = IF(Kind = 'R', ImageTail, p.RecomImageTail)
	WHERE p.ID = ID;
END //

DELIMITER ;

-- == club boards ==
-- BoardClubDB's procedures (Clubs/Board/*) over a club board's post table and its `<TableName>Files` (their shape is
-- in the clubs' section). The table name comes from ClubsBoardInfo. A new post starts a thread (MID = its own PID)
-- at the top of the list (the highest LinkID + 1); a reply takes its parent's MID, its place (LinkID: the parent and
-- the rows above it move up one, so the reply is just under its parent) and its depth + 1 (TreeID).
DELIMITER //

CREATE PROCEDURE SP_Club_GET_BOARD_INFO(IN BoardID INT)
BEGIN
	SELECT b.ID, b.Subject, b.TableName, b.Html, b.DisplayType, b.Image, b.ImageHeadName, b.CssClassHead, b.Type,
		b.PageNameContent, b.PageNameEdit, b.PageNameList, b.PageNameReply, b.PageNameWrite
	FROM ClubsBoardInfo b WHERE b.ID = BoardID;
END //

CREATE PROCEDURE SP_CLUB_UpdateBoardInfo(OUT RETURN_VALUE INT, IN BoardID INT, IN BBSSubject VARCHAR(50),
	IN BBSTable VARCHAR(50), IN BBSHtml MEDIUMTEXT, IN BBSDisplayType TINYINT UNSIGNED, IN BBSImage VARCHAR(80),
	IN BBSImageHeadName VARCHAR(40), IN BBSCssClassHead VARCHAR(20), IN BBSType TINYINT UNSIGNED,
	IN BBSPageNameContent VARCHAR(50), IN BBSPageNameEdit VARCHAR(50), IN BBSPageNameList VARCHAR(50),
	IN BBSPageNameReply VARCHAR(50), IN BBSPageNameWrite VARCHAR(50))
BEGIN
	UPDATE ClubsBoardInfo b SET b.Subject = BBSSubject, b.TableName = BBSTable, b.Html = BBSHtml,
		b.DisplayType = BBSDisplayType, b.Image = BBSImage, b.ImageHeadName = BBSImageHeadName,
		b.CssClassHead = BBSCssClassHead, b.Type = BBSType, b.PageNameContent = BBSPageNameContent,
		b.PageNameEdit = BBSPageNameEdit, b.PageNameList = BBSPageNameList, b.PageNameReply = BBSPageNameReply,
		b.PageNameWrite = BBSPageNameWrite
	WHERE b.ID = BoardID;
	SET RETURN_VALUE = BoardID;
END //

-- Paging in two steps as on the lecture boards (BoardClubDB.GetList): the count is the lecture boards' LactureListCount.
CREATE PROCEDURE ClubBoardListPage(IN TableName VARCHAR(50), IN WhereClause VARCHAR(200), IN ASC_COUNT INT,
	IN ROW_COUNT INT)
BEGIN
	SET @club_board_sql = CONCAT('SELECT PID, Subject, Writer, Visited, RegDate, Email, TreeID, MID, FileCount ',
		'FROM (SELECT * FROM `', REPLACE(TableName, '`', '``'), '` ', IFNULL(WhereClause, ''),
		' ORDER BY LinkID LIMIT ?) p ORDER BY LinkID DESC LIMIT ?');
	PREPARE s FROM @club_board_sql; EXECUTE s USING ASC_COUNT, ROW_COUNT; DEALLOCATE PREPARE s;
END //

CREATE PROCEDURE SP_Club_BOARD_LIST_COUNT(IN PAGE INT, INOUT ROW_COUNT INT, OUT ASC_Count INT, OUT RecCount INT,
	OUT PageCount INT, IN TableName VARCHAR(50))
BEGIN
	CALL LactureListCount(TableName, '', PAGE, ROW_COUNT, ASC_Count, RecCount, PageCount);
END //

CREATE PROCEDURE SP_Club_BOARD_LIST(IN ASC_COUNT INT, IN ROW_COUNT INT, IN TableName VARCHAR(50))
BEGIN
	CALL ClubBoardListPage(TableName, '', ASC_COUNT, ROW_COUNT);
END //

CREATE PROCEDURE SP_Club_BOARD_LIST_WITH_WHERE_COUNT(IN PAGE INT, INOUT ROW_COUNT INT, OUT ASC_Count INT,
	OUT RecCount INT, OUT PageCount INT, IN `Where` VARCHAR(200), IN TableName VARCHAR(50))
BEGIN
	CALL LactureListCount(TableName, `Where`, PAGE, ROW_COUNT, ASC_Count, RecCount, PageCount);
END //

CREATE PROCEDURE SP_Club_BOARD_LIST_WITH_WHERE(IN ASC_COUNT INT, IN ROW_COUNT INT, IN WHERE_CLAUSE VARCHAR(200),
	IN TableName VARCHAR(50))
BEGIN
	CALL ClubBoardListPage(TableName, WHERE_CLAUSE, ASC_COUNT, ROW_COUNT);
END //

-- The posts of one thread, in list order.
CREATE PROCEDURE SP_Club_BOARD_LIST_BY_MID(IN MID INT, IN TableName VARCHAR(50))
BEGIN
	SET @club_board_sql = CONCAT('SELECT PID, Subject, Writer, Visited, RegDate, Email, TreeID FROM `',
		REPLACE(TableName, '`', '``'), '` WHERE MID = ? ORDER BY LinkID DESC');
	PREPARE s FROM @club_board_sql; EXECUTE s USING MID; DEALLOCATE PREPARE s;
END //

-- One post: 0 Writer, 1 Subject, 2 RegDate, 3 Content, 4 Visited, 5 Email, 6 Format, 7 UserIP, 8 FileCount,
-- 9 UserID, 10 UseAvatar, 11 AvatarExpression.
CREATE PROCEDURE SP_Club_GET_CONTENT(IN PID BIGINT, IN TableName VARCHAR(50))
BEGIN
	SET @club_board_sql = CONCAT('SELECT Writer, Subject, RegDate, Content, Visited, Email, Format, UserIP, FileCount, ',
		'UserID, UseAvatar, AvatarExpression FROM `', REPLACE(TableName, '`', '``'), '` WHERE PID = ?');
	PREPARE s FROM @club_board_sql; EXECUTE s USING PID; DEALLOCATE PREPARE s;
END //

-- The Files tables of both kinds of board have the same shape.
CREATE PROCEDURE SP_Club_GET_FILEINFO(IN PID BIGINT, IN TableName VARCHAR(50))
BEGIN
	CALL SP_LACTURE_GET_FILEINFO(PID, TableName);
END //

-- A new thread at the top of the list; returns the post's PID.
CREATE PROCEDURE SP_Club_ADD_ROW(OUT RETURN_VALUE INT, IN SUBJECT VARCHAR(100), IN WRITER VARCHAR(20),
	IN UserID VARCHAR(20), IN EMAIL VARCHAR(40), IN CONTENT LONGTEXT, IN PASSWORD VARCHAR(12), IN USERIP VARCHAR(20),
	IN FORMAT TINYINT UNSIGNED, IN UseAvatar BOOLEAN, IN AvatarExpression TINYINT UNSIGNED, IN TableName VARCHAR(50),
	IN FILECOUNT TINYINT UNSIGNED)
BEGIN
	DECLARE t VARCHAR(110) DEFAULT CONCAT('`', REPLACE(TableName, '`', '``'), '`');
	SET @club_board_sql = CONCAT('INSERT INTO ', t, ' (MID, LinkID, TreeID, Subject, Writer, UserID, Email, Content, ',
		'Password, UserIP, Format, FileCount, UseAvatar, AvatarExpression) ',
		'SELECT 0, IFNULL(MAX(LinkID), 0) + 1, 0, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ? FROM ', t);
	PREPARE s FROM @club_board_sql;
	EXECUTE s USING SUBJECT, WRITER, UserID, EMAIL, CONTENT, IFNULL(PASSWORD, ''), USERIP, FORMAT, FILECOUNT,
		UseAvatar, AvatarExpression;
	DEALLOCATE PREPARE s;
	SET RETURN_VALUE = LAST_INSERT_ID();
	SET @club_board_sql = CONCAT('UPDATE ', t, ' SET MID = PID WHERE PID = ?');
	PREPARE s FROM @club_board_sql; EXECUTE s USING RETURN_VALUE; DEALLOCATE PREPARE s;
END //

CREATE PROCEDURE SP_Club_MODIFY_ROW(IN PID BIGINT, IN SUBJECT VARCHAR(100), IN CONTENT LONGTEXT, IN USERIP VARCHAR(20),
	IN FORMAT TINYINT UNSIGNED, IN UseAvatar BOOLEAN, IN AvatarExpression TINYINT UNSIGNED, IN TableName VARCHAR(50),
	IN FILECOUNT TINYINT UNSIGNED)
BEGIN
	SET @club_board_sql = CONCAT('UPDATE `', REPLACE(TableName, '`', '``'), '` SET Subject = ?, Content = ?, ',
		'UserIP = ?, Format = ?, UseAvatar = ?, AvatarExpression = ?, FileCount = ? WHERE PID = ?');
	PREPARE s FROM @club_board_sql;
	EXECUTE s USING SUBJECT, CONTENT, USERIP, FORMAT, UseAvatar, AvatarExpression, FILECOUNT, PID;
	DEALLOCATE PREPARE s;
END //

-- A reply to post PID, just under it; returns the reply's PID.
CREATE PROCEDURE SP_Club_INSERT_REPLY_ROW(OUT RETURN_VALUE INT, IN PID BIGINT, IN SUBJECT VARCHAR(100),
	IN WRITER VARCHAR(20), IN EMAIL VARCHAR(40), IN CONTENT LONGTEXT, IN UserID VARCHAR(20), IN USERIP VARCHAR(20),
	IN FORMAT TINYINT UNSIGNED, IN UseAvatar BOOLEAN, IN AvatarExpression TINYINT UNSIGNED, IN TableName VARCHAR(50),
	IN FILECOUNT TINYINT UNSIGNED)
BEGIN
	DECLARE t VARCHAR(110) DEFAULT CONCAT('`', REPLACE(TableName, '`', '``'), '`');
	SET @club_board_sql = CONCAT('SELECT MID, LinkID, TreeID INTO @club_board_mid, @club_board_link, @club_board_tree ',
		'FROM ', t, ' WHERE PID = ?');
	PREPARE s FROM @club_board_sql; EXECUTE s USING PID; DEALLOCATE PREPARE s;
	SET @club_board_sql = CONCAT('UPDATE ', t, ' SET LinkID = LinkID + 1 WHERE LinkID >= ?');
	PREPARE s FROM @club_board_sql; EXECUTE s USING @club_board_link; DEALLOCATE PREPARE s;
	SET @club_board_sql = CONCAT('INSERT INTO ', t, ' (MID, LinkID, TreeID, Subject, Writer, UserID, Email, Content, ',
		'UserIP, Format, FileCount, UseAvatar, AvatarExpression) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)');
	PREPARE s FROM @club_board_sql;
	EXECUTE s USING @club_board_mid, @club_board_link, @club_board_tree + 1, SUBJECT, WRITER, UserID, EMAIL, CONTENT,
		USERIP, FORMAT, FILECOUNT, UseAvatar, AvatarExpression;
	DEALLOCATE PREPARE s;
	SET RETURN_VALUE = LAST_INSERT_ID();
END //

-- Deletes post FeedPID of thread FeedMID unless it has replies (the post under it is deeper): then returns -1.
CREATE PROCEDURE SP_Club_BOARD_DELETE_ONE(OUT RETURN_VALUE INT, IN FeedPID INT, IN FeedMID INT, IN TableName VARCHAR(50))
BEGIN
	DECLARE t VARCHAR(110) DEFAULT CONCAT('`', REPLACE(TableName, '`', '``'), '`');
	SET @club_board_link = NULL, @club_board_tree = NULL, @club_board_next = NULL;
	SET @club_board_sql = CONCAT('SELECT LinkID, TreeID INTO @club_board_link, @club_board_tree FROM ', t,
		' WHERE PID = ? AND MID = ?');
	PREPARE s FROM @club_board_sql; EXECUTE s USING FeedPID, FeedMID; DEALLOCATE PREPARE s;
	SET @club_board_sql = CONCAT('SELECT TreeID INTO @club_board_next FROM ', t,
		' WHERE LinkID < ? ORDER BY LinkID DESC LIMIT 1');
	PREPARE s FROM @club_board_sql; EXECUTE s USING @club_board_link; DEALLOCATE PREPARE s;
	IF @club_board_next > @club_board_tree THEN
		SET RETURN_VALUE = -1;
	ELSE
		SET @club_board_sql = CONCAT('DELETE FROM ', t, ' WHERE PID = ?');
		PREPARE s FROM @club_board_sql; EXECUTE s USING FeedPID; DEALLOCATE PREPARE s;
		SET RETURN_VALUE = 1;
	END IF;
END //

CREATE PROCEDURE SP_Club_INCREASE_VISTED(IN PID BIGINT, IN TableName VARCHAR(50))
BEGIN
	SET @club_board_sql = CONCAT('UPDATE `', REPLACE(TableName, '`', '``'), '` SET Visited = Visited + 1 WHERE PID = ?');
	PREPARE s FROM @club_board_sql; EXECUTE s USING PID; DEALLOCATE PREPARE s;
END //

DELIMITER ;
