-- pubs: the SQL Server sample database "pubs" as the parts read it, in MariaDB (loaded by start.sh).
-- Only the table and columns the code reads: authors (003, 004, 022, 025, 031, 033, 049). Standard column names
-- and types (id = varchar(11), contract bit); the rows are our own.
--   003: first names beginning with upper-case 'S' and lower-case 's' (the two counts differ)
--   004: au_lname 'Karsen' (and no 'karsen')
--   022: au_id 172-32-1176

CREATE TABLE authors (
	au_id    VARCHAR(11) NOT NULL PRIMARY KEY,
	au_lname VARCHAR(40) NOT NULL,
	au_fname VARCHAR(20) NOT NULL,
	contract BIT         NOT NULL
);

INSERT INTO authors (au_id, au_lname, au_fname, contract) VALUES
('172-32-1176', 'Marlow',   'Thea',    1),
('204-51-3390', 'Karsen',   'Ingrid',  1),
('238-77-0412', 'Okafor',   'Sabine',  0),
('301-16-5528', 'Lindqvist','Stellan', 1),
('355-90-2247', 'Abernathy','sol',     1),
('419-63-8801', 'Fontaine', 'Remy',    0),
('482-05-1934', 'Takeda',   'Hana',    1),
('527-38-6650', 'Brennan',  'Cormac',  1);
