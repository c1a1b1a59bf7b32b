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

-- 052_WebServices: tbDataPresentation1 (GetDataSet reads it, InsertRecord adds two rows in one transaction), until
-- 011_Chapter19, which reads it too, defines it.
CREATE TABLE tbDataPresentation1 (
	id    INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
	item  VARCHAR(50) NOT NULL,
	price NUMERIC(10) NOT NULL
);

INSERT INTO tbDataPresentation1 (item, price) VALUES
('노트', 1500),
('연필', 500),
('지우개', 300);
-- end 052_WebServices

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
