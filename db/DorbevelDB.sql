-- DorbevelDB: the authors that 017, 023, 029 and 036 read (SELECT AuthorID, Author_FirstName, Author_LastName
-- FROM tabAuthors); 017 and 029 add AuthorID 6 while the table holds fewer than 6 rows, so it starts with IDs 1-5.
CREATE TABLE tabAuthors (
  AuthorID int NOT NULL PRIMARY KEY,
  Author_FirstName char(50) NOT NULL,
  Author_LastName char(50) NOT NULL
);

INSERT INTO tabAuthors (AuthorID, Author_FirstName, Author_LastName) VALUES
  (1, 'Jane Marie', 'Doe'),
  (2, 'John', 'Smith'),
  (3, 'Paolo Enrico', 'Rinaldi'),
  (4, 'Marta Elena', 'Rinaldi'),
  (5, 'Alice', 'Brown');
