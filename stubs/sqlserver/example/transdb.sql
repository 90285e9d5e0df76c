-- The example's transaction database, C01Trans, named by C01Admindb's dbmaster, for the SQL
-- Server stand-in: rows on 2026-12-01 and 2026-12-02.
CREATE TABLE sys_procedures (name TEXT COLLATE NOCASE PRIMARY KEY, text TEXT);

CREATE TABLE customer (Entrefno int constraint PK_customer primary key, CustName nvarchar(50), Mobile nvarchar(15));
INSERT INTO customer VALUES (101, 'Anita', '9000000001'), (102, 'Ravi', NULL), (201, 'O''Neil', '9000000003');

CREATE TABLE Saleshead (Entrefno int constraint PK_saleshead primary key, Billdate date, NetAmount money, Remarks ntext);
INSERT INTO Saleshead VALUES (101, '2026-12-01', 5250.5, 'Gift'), (102, '2026-12-01', 820.75, NULL), (201, '2026-12-02', 1641.5, NULL);

CREATE TABLE Sales (Entrefno int, Billdate datetime, ItemId int, Qty numeric(10,3), Amount numeric(12,2),
  constraint PK_sales primary key (Entrefno, ItemId));
INSERT INTO Sales VALUES (101, '2026-12-01', 1, 1, 5250.5), (102, '2026-12-01', 2, 1, 820.75), (201, '2026-12-02', 2, 2, 1641.5);

CREATE TABLE Exchange (Entrefno int, Billdate datetime, ItemName nvarchar(50), Weight numeric(10,3));
INSERT INTO Exchange VALUES (101, '2026-12-01', 'Old Ring', 4.5), (201, '2026-12-02', 'Old Chain', 10.25);

CREATE TABLE itemtag (TagNo nvarchar(20), ItemId int, Trandate datetime);
INSERT INTO itemtag VALUES ('T-1', 1, '2026-12-01'), ('T-2', 2, '2026-12-02');

CREATE TABLE outstanding (Entrefno int, Billdate datetime, Balance numeric(12,2));
INSERT INTO outstanding VALUES (102, '2026-12-01', 120), (201, '2026-12-02', 41.5);

CREATE TABLE itempurch (PurchNo int, dcdate datetime, ItemId int, Qty numeric(10,3));
INSERT INTO itempurch VALUES (1, '2026-12-01', 1, 5), (2, '2026-12-02', 3, 1);

INSERT INTO sys_procedures VALUES
  ('spDaySales', 'CREATE PROCEDURE spDaySales @day datetime' || char(13, 10) || 'AS' || char(13, 10) || 'SELECT * FROM Sales WHERE Billdate = @day' || char(13, 10));
