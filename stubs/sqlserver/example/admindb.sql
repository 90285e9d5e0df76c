-- The example's master database, C01Admindb (company id C01), for the SQL Server stand-in.
-- sys_procedures holds the stand-in's procedures: their names and their text as written.
CREATE TABLE sys_procedures (name TEXT COLLATE NOCASE PRIMARY KEY, text TEXT);

CREATE TABLE dbmaster (dbName nvarchar(50), startdate datetime, enddate datetime);
INSERT INTO dbmaster VALUES ('C01Trans', date('now', '-1 year'), date('now', '+1 year'));

CREATE TABLE Softcontrol (ctlid nvarchar(50), ctltext nvarchar(200));
INSERT INTO Softcontrol VALUES ('NetServerName', 'cloudsql.example'), ('NetUserName', 'clouduser'),
  ('Netpassword', 'example'), ('NetDbName', 'CloudDb'), ('NetTableName', '');

CREATE TABLE items (ItemId int identity constraint PK_items primary key, ItemName nvarchar(50),
  Rate numeric(10,2) default 0, Active nvarchar(1) default 'Y');
INSERT INTO items VALUES (1, 'Gold Ring', 5250.50, 'Y'), (2, 'Silver Chain', 820.75, 'Y'), (3, 'Diamond ''Star''', 99000, 'N');

-- Over 1000 rows: copied by INSERT batches rather than bulk copy.
CREATE TABLE itemstock (StockNo int constraint PK_itemstock primary key, ItemId int, Qty numeric(10,3));
WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 1250)
INSERT INTO itemstock SELECT i, i % 3 + 1, i * 0.125 FROM n;

CREATE TABLE tempitems (ItemId int, ItemName nvarchar(50));
INSERT INTO tempitems VALUES (1, 'scratch');
CREATE TABLE tempnetorders (OrderNo int, ItemName nvarchar(50));
INSERT INTO tempnetorders VALUES (1, 'Gold Ring');

INSERT INTO sys_procedures VALUES
  ('spItemList', 'CREATE PROCEDURE spItemList' || char(13, 10) || 'AS' || char(13, 10) || 'SELECT ItemId, ItemName, Rate FROM items' || char(13, 10)),
  ('spItemCompare', 'CREATE PROCEDURE spItemCompare' || char(13, 10) || 'AS' || char(13, 10) || 'SELECT * FROM items WHERE Rate > 1000' || char(13, 10));
