-- DotNetBooks (001_DayOfDotNet): the books, authors and publishers the book grids show, loaded by ./start.sh.
-- BooksData reaches it only through the five procedures below (SQL Server stand-in: CALL with the parameters
-- by name, without '@'; p_ keeps a parameter apart from a column of the same name). The rows are our own.
--   GetAllBooks          ISBN, Title, Publisher (= Publishers.Name), ReleaseDate, Price, Description, AmazonLink
--   GetBookInfo          two result sets: the book (as GetAllBooks), then its authors (ISBN, AuthorName, Email)
--   GetAllAuthorsByBooks ISBN, AuthorName, Email
--   GetAllPublishers     PublisherID (the list's value, UpdateBook's @publisher), Name
--   UpdateBook           stores the edit grid's row
-- No column name begins with another's (the sort toggle compares by prefix).

CREATE TABLE Publishers (
	PublisherID INT AUTO_INCREMENT PRIMARY KEY,
	Name        VARCHAR(100) NOT NULL
);

CREATE TABLE Books (
	ISBN        VARCHAR(14)   NOT NULL PRIMARY KEY,
	Title       VARCHAR(200)  NOT NULL,
	PublisherID INT           NOT NULL,
	ReleaseDate DATETIME      NOT NULL,
	Price       DECIMAL(19,4) NOT NULL,
	Description LONGTEXT      NULL,
	AmazonLink  VARCHAR(255)  NULL,
	FOREIGN KEY (PublisherID) REFERENCES Publishers (PublisherID)
);

CREATE TABLE Authors (
	AuthorID   INT AUTO_INCREMENT PRIMARY KEY,
	AuthorName VARCHAR(100) NOT NULL,
	Email      VARCHAR(100) NOT NULL
);

CREATE TABLE BookAuthors (
	ISBN     VARCHAR(14) NOT NULL,
	AuthorID INT         NOT NULL,
	PRIMARY KEY (ISBN, AuthorID),
	FOREIGN KEY (ISBN) REFERENCES Books (ISBN),
	FOREIGN KEY (AuthorID) REFERENCES Authors (AuthorID)
);

INSERT INTO Publishers (PublisherID, Name) VALUES
(1, 'Harbor Lane Press'),
(2, 'Quartz Ridge Books'),
(3, 'Tollgate Technical');

INSERT INTO Books (ISBN, Title, PublisherID, ReleaseDate, Price, Description, AmazonLink) VALUES
('1-930001-01-3', 'Grids and Lists in Web Forms',      1, '2002-03-15', 39.9900, 'Binding tables to data grids, step by step.',       'http://www.amazon.com/exec/obidos/ASIN/1930001013'),
('1-930001-02-1', 'Data Sets Without Tears',           2, '2002-06-01', 44.5000, 'Tables, relations and views held in memory.',        'http://www.amazon.com/exec/obidos/ASIN/1930001021'),
('1-930001-03-X', 'Stored Procedures for Busy People', 3, '2001-11-20', 29.9500, 'Writing and calling procedures from managed code.',  'http://www.amazon.com/exec/obidos/ASIN/193000103X'),
('1-930001-04-8', 'Paging Through Large Results',      1, '2002-09-10', 34.0000, 'Paging and sorting long lists on the server.',       'http://www.amazon.com/exec/obidos/ASIN/1930001048'),
('1-930001-05-6', 'Master and Detail Pages',           3, '2003-01-25', 49.9900, 'Nesting one grid inside another.',                   'http://www.amazon.com/exec/obidos/ASIN/1930001056');

INSERT INTO Authors (AuthorID, AuthorName, Email) VALUES
(1, 'Mara Ellison',  'mara.ellison@example.com'),
(2, 'Tobias Wren',   'tobias.wren@example.com'),
(3, 'Ines Carvalho', 'ines.carvalho@example.com'),
(4, 'Dev Raman',     'dev.raman@example.com');

INSERT INTO BookAuthors (ISBN, AuthorID) VALUES
('1-930001-01-3', 1), ('1-930001-01-3', 2),
('1-930001-02-1', 3),
('1-930001-03-X', 4),
('1-930001-04-8', 1),
('1-930001-05-6', 2), ('1-930001-05-6', 3), ('1-930001-05-6', 4);

DELIMITER //

CREATE PROCEDURE GetAllBooks()
BEGIN
	SELECT b.ISBN, b.Title, p.Name AS Publisher, b.ReleaseDate, b.Price, b.Description, b.AmazonLink
	FROM Books b INNER JOIN Publishers p ON b.PublisherID = p.PublisherID
	ORDER BY b.ISBN;
END //

CREATE PROCEDURE GetBookInfo(IN p_isbn VARCHAR(14))
BEGIN
	SELECT b.ISBN, b.Title, p.Name AS Publisher, b.ReleaseDate, b.Price, b.Description, b.AmazonLink
	FROM Books b INNER JOIN Publishers p ON b.PublisherID = p.PublisherID
	WHERE b.ISBN = p_isbn;
	SELECT ba.ISBN, a.AuthorName, a.Email
	FROM BookAuthors ba INNER JOIN Authors a ON ba.AuthorID = a.AuthorID
	WHERE ba.ISBN = p_isbn
	ORDER BY a.AuthorName;
END //

CREATE PROCEDURE GetAllAuthorsByBooks()
BEGIN
	SELECT ba.ISBN, a.AuthorName, a.Email
	FROM BookAuthors ba INNER JOIN Authors a ON ba.AuthorID = a.AuthorID
	ORDER BY ba.ISBN, a.AuthorName;
END //

CREATE PROCEDURE GetAllPublishers()
BEGIN
	SELECT PublisherID, Name FROM Publishers ORDER BY Name;
END //

CREATE PROCEDURE UpdateBook(IN p_isbn VARCHAR(14), IN p_title VARCHAR(200), IN p_publisher INT, IN p_releaseDate DATETIME,
	IN p_price DECIMAL(19,4), IN p_description LONGTEXT, IN p_amazonLink VARCHAR(255))
BEGIN
	UPDATE Books SET Title = p_title, PublisherID = p_publisher, ReleaseDate = p_releaseDate, Price = p_price,
		Description = p_description, AmazonLink = p_amazonLink
	WHERE ISBN = p_isbn;
END //

DELIMITER ;
