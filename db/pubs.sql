-- pubs: the SQL Server sample database "pubs" as the parts read it, in MariaDB (loaded by start.sh).
-- Only the table the code reads: authors (003, 004, 022, 025, 031, 033, 049). Standard column names and
-- types (id = varchar(11), contract bit); the rows are our own.
--   003: first names beginning with upper-case 'S' and lower-case 's' (the two counts differ)
--   004: au_lname 'Karsen' (and no 'karsen')
--   022: au_id 172-32-1176

CREATE TABLE authors (
	au_id    VARCHAR(11) NOT NULL PRIMARY KEY,
	au_lname VARCHAR(40) NOT NULL,
	au_fname VARCHAR(20) NOT NULL,
	phone    CHAR(12)    NOT NULL DEFAULT 'UNKNOWN',
	address  VARCHAR(40) NULL,
	city     VARCHAR(20) NULL,
	state    CHAR(2)     NULL,
	zip      CHAR(5)     NULL,
	contract BIT         NOT NULL
);

INSERT INTO authors (au_id, au_lname, au_fname, phone, address, city, state, zip, contract) VALUES
('172-32-1176', 'Marlow',   'Thea',    '503 555-0141', '12 Fern Hollow Rd.',   'Salem',     'OR', '97301', 1),
('204-51-3390', 'Karsen',   'Ingrid',  '612 555-0178', '48 Lakeview Terrace',  'Duluth',    'MN', '55802', 1),
('238-77-0412', 'Okafor',   'Sabine',  '404 555-0115', '9 Magnolia Court',     'Macon',     'GA', '31201', 0),
('301-16-5528', 'Lindqvist','Stellan', '206 555-0163', '300 Harbor Way',       'Tacoma',    'WA', '98402', 1),
('355-90-2247', 'Abernathy','sol',     '802 555-0107', '5 Quarry Lane',        'Barre',     'VT', '05641', 1),
('419-63-8801', 'Fontaine', 'Remy',    '504 555-0199', '77 Levee Street',      'Houma',     'LA', '70360', 0),
('482-05-1934', 'Takeda',   'Hana',    '808 555-0122', '1 Palm Grove',         'Hilo',      'HI', '96720', 1),
('527-38-6650', 'Brennan',  'Cormac',  '617 555-0186', '210 Wharf Row',        'Lowell',    'MA', '01852', 1);
