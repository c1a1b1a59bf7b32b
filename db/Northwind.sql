-- Northwind: the SQL Server sample database "Northwind" as the parts read it, in MariaDB (loaded by start.sh).
-- Standard table and column names and types (nchar/nvarchar -> CHAR/VARCHAR, money -> DECIMAL(19,4), real -> FLOAT,
-- ntext -> LONGTEXT, identity -> AUTO_INCREMENT); only the tables the code reads; the rows are our own.
--   Customers       001, 002, 024, 026, 038 (ContactName unique and non-null: 026/038 make it the key)
--   Orders          001, 002 (first OrderID 10248, at least two orders)
--   [Order Details] 001, 002
--   Products        001, 032 (every SupplierID matches a supplier)
--   Categories      001
--   Suppliers       032
--   Authors         029 (not in the standard sample: a pubs-shaped table; rows added with names only can be
--                   inserted, and deleted again by the key they hold: the key is the name, au_id may be NULL)
-- 002 deletes customer PARIS (it has no orders) and needs another customer before it.

CREATE TABLE Customers (
	CustomerID   CHAR(5)     NOT NULL PRIMARY KEY,
	CompanyName  VARCHAR(40) NOT NULL,
	ContactName  VARCHAR(30) NULL,
	ContactTitle VARCHAR(30) NULL,
	Address      VARCHAR(60) NULL,
	City         VARCHAR(15) NULL,
	Region       VARCHAR(15) NULL,
	PostalCode   VARCHAR(10) NULL,
	Country      VARCHAR(15) NULL,
	Phone        VARCHAR(24) NULL,
	Fax          VARCHAR(24) NULL
);

CREATE TABLE Categories (
	CategoryID   INT AUTO_INCREMENT PRIMARY KEY,
	CategoryName VARCHAR(15) NOT NULL
);

CREATE TABLE Suppliers (
	SupplierID   INT AUTO_INCREMENT PRIMARY KEY,
	CompanyName  VARCHAR(40) NOT NULL,
	ContactName  VARCHAR(30) NULL,
	ContactTitle VARCHAR(30) NULL,
	Address      VARCHAR(60) NULL,
	City         VARCHAR(15) NULL,
	Region       VARCHAR(15) NULL,
	PostalCode   VARCHAR(10) NULL,
	Country      VARCHAR(15) NULL,
	Phone        VARCHAR(24) NULL,
	Fax          VARCHAR(24) NULL,
	HomePage     LONGTEXT    NULL
);

CREATE TABLE Products (
	ProductID       INT AUTO_INCREMENT PRIMARY KEY,
	ProductName     VARCHAR(40)   NOT NULL,
	SupplierID      INT           NULL,
	CategoryID      INT           NULL,
	QuantityPerUnit VARCHAR(20)   NULL,
	UnitPrice       DECIMAL(19,4) NULL DEFAULT 0,
	UnitsInStock    SMALLINT      NULL DEFAULT 0,
	UnitsOnOrder    SMALLINT      NULL DEFAULT 0,
	ReorderLevel    SMALLINT      NULL DEFAULT 0,
	Discontinued    BIT           NOT NULL DEFAULT 0,
	FOREIGN KEY (SupplierID) REFERENCES Suppliers (SupplierID),
	FOREIGN KEY (CategoryID) REFERENCES Categories (CategoryID)
);

CREATE TABLE Orders (
	OrderID        INT AUTO_INCREMENT PRIMARY KEY,
	CustomerID     CHAR(5)       NULL,
	OrderDate      DATETIME      NULL,
	RequiredDate   DATETIME      NULL,
	ShippedDate    DATETIME      NULL,
	FOREIGN KEY (CustomerID) REFERENCES Customers (CustomerID)
);

CREATE TABLE `Order Details` (
	OrderID   INT           NOT NULL,
	ProductID INT           NOT NULL,
	UnitPrice DECIMAL(19,4) NOT NULL DEFAULT 0,
	Quantity  SMALLINT      NOT NULL DEFAULT 1,
	Discount  FLOAT         NOT NULL DEFAULT 0,
	PRIMARY KEY (OrderID, ProductID),
	FOREIGN KEY (OrderID) REFERENCES Orders (OrderID),
	FOREIGN KEY (ProductID) REFERENCES Products (ProductID)
);

CREATE TABLE Authors (
	au_id    INT         NULL,
	au_lname VARCHAR(40) NOT NULL,
	au_fname VARCHAR(40) NOT NULL,
	phone    CHAR(12)    NULL,
	address  VARCHAR(40) NULL,
	city     VARCHAR(20) NULL,
	state    CHAR(2)     NULL,
	zip      CHAR(5)     NULL,
	contract BIT         NULL,
	PRIMARY KEY (au_lname, au_fname)
);

INSERT INTO Customers VALUES
('AMBER', 'Amber Lantern Foods',     'Nadia Horvath',   'Owner',              '14 Lantern Alley',     'Graz',      NULL,   '8010',     'Austria', '0316-555 201', NULL),
('BIRCH', 'Birchwood General Store', 'Elliot Cranmore', 'Purchasing Manager', '2 Birch Hill',         'Leeds',     NULL,   'LS1 4AB',  'UK',      '(0113) 555-0190', '(0113) 555-0191'),
('CEDAR', 'Cedar Point Market',      'Ramona Vidal',    'Sales Agent',        'Av. del Cedro 310',    'Valencia',  NULL,   '46001',    'Spain',   '(96) 555 12 34', NULL),
('DUNES', 'Dunes & Co. Delicatessen','Pieter Aalbers',  'Accounting Manager', 'Duinweg 56',           'Haarlem',   NULL,   '2011 AB',  'Netherlands', '023-555 7788', NULL),
('PARIS', 'Comptoir de la Seine',    'Lucie Marchand',  'Marketing Manager',  '8, quai des Orfevres', 'Paris',     NULL,   '75001',    'France',  '(1) 55.55.01.23', '(1) 55.55.01.24'),
('QUILL', 'Quill & Ledger Imports',  'Harlan Beaumont', 'Order Administrator','901 Inkwell Blvd.',    'Portland',  'OR',   '97205',    'USA',     '(503) 555-0133', NULL),
('ROWAN', 'Rowan Tree Provisions',   'Aoife Gallagher', 'Owner',              '3 Rowan Quay',         'Galway',    NULL,   'H91 X2C4', 'Ireland', '091-555 420', NULL);

INSERT INTO Categories (CategoryID, CategoryName) VALUES
(1, 'Drinks'),
(2, 'Sauces'),
(3, 'Sweets'),
(4, 'Cheeses');

INSERT INTO Suppliers (SupplierID, CompanyName, ContactName, ContactTitle, Address, City, Region, PostalCode, Country, Phone) VALUES
(1, 'Fjordlys Drikker',       'Ingvild Rasmussen', 'Sales Manager',    'Bryggen 4',           'Bergen',   NULL, '5003',      'Norway',  '55 55 01 02'),
(2, 'Hafenkontor Gewuerze',   'Jonas Brandt',      'Export Manager',   'Speicherstrasse 19',  'Bremen',   NULL, '28195',     'Germany', '0421-555 3310'),
(3, 'Sakura Kashi Ltd.',      'Mei Fujiwara',      'Owner',            '2-7 Kawaramachi',     'Kyoto',    NULL, '604-8005',  'Japan',   '(075) 555-0147'),
(4, 'Serra Azul Laticinios',  'Tiago Moreira',     'Sales Agent',      'Rua das Flores 88',   'Curitiba', 'PR', '80010-010', 'Brazil',  '(41) 555-0712'),
(5, 'Nordkap Saft',           'Eirik Solberg',     'Marketing Agent',  'Havnegata 12',        'Tromso',   NULL, '9008',      'Norway',  '77 55 04 19');

INSERT INTO Products (ProductID, ProductName, SupplierID, CategoryID, QuantityPerUnit, UnitPrice, UnitsInStock, UnitsOnOrder, ReorderLevel, Discontinued) VALUES
(1, 'Cloudberry Spritz',     1, 1, '12 - 330 ml bottles', 16.5000, 40, 0, 10, 0),
(2, 'Bremen Mustard Paste',  2, 2, '24 - 200 g jars',     11.2500, 65, 10, 20, 0),
(3, 'Yuzu Jelly Drops',      3, 3, '10 boxes x 12 pcs',   23.0000, 18, 20, 15, 0),
(4, 'Serra Smoked Cheese',   4, 4, '6 - 1 kg wheels',     38.0000, 12, 0, 5, 0),
(5, 'Spruce Tip Syrup',      5, 1, '12 - 250 ml bottles', 14.7500, 30, 0, 10, 1),
(6, 'Matcha Shortbread',     3, 3, '20 - 150 g packs',    9.8000,  55, 0, 25, 0);

INSERT INTO Orders (OrderID, CustomerID, OrderDate, RequiredDate, ShippedDate) VALUES
(10248, 'AMBER', '1997-03-04', '1997-04-01', '1997-03-11'),
(10249, 'QUILL', '1997-03-05', '1997-04-02', '1997-03-09'),
(10250, 'BIRCH', '1997-03-07', '1997-04-04', '1997-03-14'),
(10251, 'AMBER', '1997-03-10', '1997-04-07', NULL),
(10252, 'CEDAR', '1997-03-12', '1997-04-09', '1997-03-18'),
(10253, 'DUNES', '1997-03-14', '1997-03-28', '1997-03-20'),
(10254, 'ROWAN', '1997-03-17', '1997-04-14', '1997-03-24');

INSERT INTO `Order Details` (OrderID, ProductID, UnitPrice, Quantity, Discount) VALUES
(10248, 1, 16.5000, 12, 0),
(10248, 4, 38.0000, 3,  0.1),
(10249, 2, 11.2500, 20, 0.05),
(10249, 3, 23.0000, 6,  0),
(10250, 6, 9.8000,  15, 0),
(10251, 1, 16.5000, 8,  0.15),
(10251, 5, 14.7500, 10, 0),
(10252, 2, 11.2500, 4,  0),
(10253, 4, 38.0000, 5,  0.2),
(10253, 6, 9.8000,  30, 0),
(10254, 3, 23.0000, 9,  0.05);

INSERT INTO Authors (au_id, au_lname, au_fname, phone, address, city, state, zip, contract) VALUES
(1, 'Whitcombe', 'Adele',  '415 555-0110', '40 Signal Hill',  'Oakland',  'CA', '94612', 1),
(2, 'Osei',      'Kwame',  '312 555-0154', '18 Lakeshore Dr.','Evanston', 'IL', '60201', 0),
(3, 'Novak',     'Petra',  '303 555-0171', '6 Aspen Row',     'Boulder',  'CO', '80302', 1);
