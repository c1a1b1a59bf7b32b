-- AspDotNetBook: the database of the book's web and component samples, in MariaDB (loaded by start.sh).

-- 045_MemoDb: the memos of MemoDB_Tx / MemoDB_nTx (select * from tbMemo; insert, update and delete by id).
-- A memo is required, so inserting none fails (and the component's transaction rolls back).
CREATE TABLE tbMemo (
	id   INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	memo NVARCHAR(200) NOT NULL
);

INSERT INTO tbMemo (memo) VALUES
('회의 자료 준비'),
('도서 반납');
-- end 045_MemoDb

-- 011_Chapter19, 012_Chapter20: the data-presentation tables. tbDataPresentation1 also serves 052_WebServices
-- (GetDataSet reads it; InsertRecord's second row, price 'Bad Value', must fail: price is numeric).
CREATE TABLE tbDataPresentation1 (
	id    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	item  VARCHAR(50) NOT NULL,
	price NUMERIC(10) NOT NULL
);

INSERT INTO tbDataPresentation1 (item, price) VALUES
('노트', 1500),
('연필', 500),
('지우개', 300),
('볼펜', 800),
('공책', 1200);

-- Ex04 keeps the chosen items of ListBox1 / CheckBoxList1 here (controlName "ListBox" / "CheckBoxList").
CREATE TABLE tbDataPresentation1_Selected (
	controlName VARCHAR(50) NOT NULL,
	itemId      INT NOT NULL
);

INSERT INTO tbDataPresentation1_Selected (controlName, itemId) VALUES
('ListBox', 2),
('CheckBoxList', 1),
('CheckBoxList', 3);

CREATE TABLE tbDataPresentation2 (
	id          INT NOT NULL PRIMARY KEY,
	title       VARCHAR(50) NULL,
	author      VARCHAR(20) NULL,
	price       DECIMAL(19,4) NULL,
	page        INT NULL,
	publishDate DATETIME NULL,
	description LONGTEXT NULL
);

INSERT INTO tbDataPresentation2 (id, title, author, price, page, publishDate, description) VALUES
(1, 'ASP.NET 입문', '김철수', 25000, 520, '2002-03-15', 'ASP.NET 웹 폼의 기초'),
(2, 'ADO.NET 실전', '이영희', 28000, 610, '2002-05-20', '데이터 접근과 데이터 집합'),
(3, 'C# 프로그래밍', '박민수', 22000, 480, '2001-11-10', 'C# 언어의 모든 것'),
(4, 'XML 웹 서비스', '최지영', 30000, 700, '2002-08-01', 'SOAP과 WSDL'),
(5, '웹 컨트롤 활용', '정대호', 18000, 350, '2002-01-25', '데이터 바인딩과 템플릿');

-- Orders of those books: 23 rows, so the grids page (10 a page built in, 5 through GetPagePortionInOrders).
CREATE TABLE tbDataPresentation2_Orders (
	id           INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	prodId       INT NOT NULL,
	purchaseDate DATETIME NOT NULL
);

INSERT INTO tbDataPresentation2_Orders (prodId, purchaseDate) VALUES
(1, '2002-04-01'), (2, '2002-06-02'), (3, '2002-04-03'),
(1, '2002-04-04'), (4, '2002-08-05'), (5, '2002-04-06'),
(2, '2002-06-07'), (3, '2002-04-08'), (1, '2002-04-09'),
(4, '2002-08-10'), (5, '2002-04-11'), (2, '2002-06-12'),
(3, '2002-04-13'), (1, '2002-04-14'), (4, '2002-08-15'),
(5, '2002-04-16'), (2, '2002-06-17'), (3, '2002-04-18'),
(1, '2002-04-19'), (4, '2002-08-20'), (5, '2002-04-21'),
(2, '2002-06-22'), (3, '2002-04-23');

DELIMITER //
-- Page p_PAGE (1-based) of the orders, p_ROW_COUNT rows a page.
CREATE PROCEDURE GetPagePortionInOrders(IN p_PAGE INT, IN p_ROW_COUNT INT)
BEGIN
	DECLARE skipRows INT DEFAULT (p_PAGE - 1) * p_ROW_COUNT;
	SELECT id, prodId, purchaseDate FROM tbDataPresentation2_Orders ORDER BY id LIMIT skipRows, p_ROW_COUNT;
END //
DELIMITER ;
-- end 011_Chapter19, 012_Chapter20

-- 009_Chapter17, 010_Chapter18: the ADO.NET tutorial tables. tbADO_TUT_1/2 and the three procedures serve the
-- Chapter16_Ex_Collections examples (first column int; Ex11 reads integerType 3..6; Ex12 asks for integerType 3);
-- tbADO_TUT_3_PARENT/CHILD the SqlCommandBuilder and parent/child pages (every child names an existing parent);
-- tbBLOB the uploaded images (ImageUpload, GetImage), starting with one blank GIF.
CREATE TABLE tbADO_TUT_1 (
	integerType  INT NULL,
	stringType   VARCHAR(50) NULL,
	datetimeType DATETIME NULL
);

INSERT INTO tbADO_TUT_1 (integerType, stringType, datetimeType) VALUES
(1, '하나', '2002-04-01'),
(3, '셋', '2002-04-03'),
(5, '다섯', '2002-04-05'),
(7, '일곱', '2002-04-07');

CREATE TABLE tbADO_TUT_2 (
	integerType INT NULL,
	stringType  VARCHAR(50) NULL
);

INSERT INTO tbADO_TUT_2 (integerType, stringType) VALUES
(2, '둘'),
(3, '셋');

CREATE TABLE tbADO_TUT_3_PARENT (
	id            INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	stringValue   VARCHAR(50) NULL,
	dateTimeValue DATETIME NULL
);

INSERT INTO tbADO_TUT_3_PARENT (stringValue, dateTimeValue) VALUES
('부모 1', '2002-05-01 09:00:00'),
('부모 2', '2002-05-02 10:30:00'),
('부모 3', '2002-05-03 14:15:00');

CREATE TABLE tbADO_TUT_3_CHILD (
	id          INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	parentId    INT NOT NULL,
	stringValue VARCHAR(50) NULL,
	FOREIGN KEY (parentId) REFERENCES tbADO_TUT_3_PARENT (id)
);

INSERT INTO tbADO_TUT_3_CHILD (parentId, stringValue) VALUES
(1, '자식 1-1'),
(1, '자식 1-2'),
(2, '자식 2-1'),
(3, '자식 3-1'),
(3, '자식 3-2');

CREATE TABLE tbBLOB (
	id    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	name  VARCHAR(50) NULL,
	size  BIGINT NULL,
	type  VARCHAR(30) NULL,
	image LONGBLOB NULL
);

INSERT INTO tbBLOB (name, size, type, image) VALUES
('blank.gif', 43, 'image/gif',
 X'47494638396101000100800000FFFFFF00000021F90401000000002C00000000010001000002024401003B');

DELIMITER //
CREATE PROCEDURE AdoTutSimpleSelect()
BEGIN
	SELECT integerType, stringType, datetimeType FROM tbADO_TUT_1;
END //

-- @integerType in, @stringType out: the string of that row (NULL when there is none).
CREATE PROCEDURE Get_ADO_TUT_2_ByOUTPUT(IN p_integerType INT, OUT p_stringType VARCHAR(50))
BEGIN
	SELECT t.stringType INTO p_stringType FROM tbADO_TUT_2 t WHERE t.integerType = p_integerType LIMIT 1;
END //

-- Adds a row; the return value is the number of rows the table then holds.
CREATE PROCEDURE Add_ADO_TUT_2(IN p_integerType INT, IN p_stringType VARCHAR(50), OUT RETURN_VALUE INT)
BEGIN
	INSERT INTO tbADO_TUT_2 (integerType, stringType) VALUES (p_integerType, p_stringType);
	SELECT COUNT(*) INTO RETURN_VALUE FROM tbADO_TUT_2;
END //
DELIMITER ;
-- end 009_Chapter17, 010_Chapter18
