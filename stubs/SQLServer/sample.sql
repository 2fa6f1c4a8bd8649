-- Part of the SQL Server stand-in (see OleDb.vb): the Sample database, as its catalog rows and,
-- for its three tables, as real tables with a few rows. Run after catalog.sql.
-- sysname is the type that stands for nvarchar(128): it shares nvarchar's xtype, not its xusertype.
INSERT INTO systypes (xtype, xusertype, name) VALUES (56, 56, 'int'), (106, 106, 'decimal'), (167, 167, 'varchar'),
    (175, 175, 'char'), (231, 256, 'sysname'), (231, 231, 'nvarchar'), (62, 62, 'float'), (99, 99, 'ntext');

INSERT INTO sysobjects (id, name, type) VALUES
    (101, 'Customers', 'U'), (102, 'Order Details', 'U'), (103, 'CustomerOrders', 'V'),
    (104, 'GetCustomer', 'P'), (105, 'AddOrder', 'P'), (106, 'Customers_Insert', 'TR'),
    (107, 'Products', 'U'), (108, 'ProductList', 'V'), (109, 'GetProducts', 'P');

-- status 8: the column takes NULL. length is in bytes: an nvarchar holds two to a character.
INSERT INTO syscolumns (id, colid, name, xtype, xusertype, length, prec, scale, status) VALUES
    (101, 1, 'CustomerId', 56, 56, 4, 10, 0, 0),
    (101, 2, 'Name', 167, 167, 40, 40, NULL, 0),
    (101, 3, 'Country', 175, 175, 2, 2, NULL, 8),
    (102, 1, 'OrderId', 56, 56, 4, 10, 0, 0),
    (102, 2, 'CustomerId', 56, 56, 4, 10, 0, 0),
    (102, 3, 'Price', 106, 106, 9, 10, 2, 0),
    (102, 4, 'Note', 167, 167, 100, 100, NULL, 8),
    (103, 1, 'Name', 167, 167, 40, 40, NULL, 0),
    (103, 2, 'Price', 106, 106, 9, 10, 2, 0),
    (107, 1, 'ProductId', 56, 56, 4, 10, 0, 0),
    (107, 2, 'Name', 231, 231, 100, 50, NULL, 0),
    (107, 3, 'Weight', 62, 62, 8, 53, NULL, 8),
    (107, 4, 'Description', 99, 99, 16, 0, NULL, 8),
    (107, 5, 'Buyer', 231, 256, 256, 128, NULL, 8);

INSERT INTO syscomments (id, colid, text) VALUES
    (103, 1, 'CREATE VIEW CustomerOrders AS SELECT c.Name, d.Price FROM Customers c, [Order Details] d WHERE c.CustomerId = d.CustomerId'),
    (104, 1, 'CREATE PROCEDURE GetCustomer @CustomerId int AS SELECT * FROM Customers WHERE CustomerId = @CustomerId'),
    (105, 1, 'CREATE PROCEDURE AddOrder @OrderId int, @CustomerId int, @Price decimal(10,2) AS'),
    (105, 2, 'INSERT INTO [Order Details] (OrderId, CustomerId, Price) VALUES (@OrderId, @CustomerId, @Price)'),
    (106, 1, 'CREATE TRIGGER Customers_Insert ON Customers FOR INSERT AS UPDATE Customers SET Country = ''GB'' WHERE Country IS NULL'),
    -- Created WITH ENCRYPTION: the server shows no text.
    (108, 1, NULL), (109, 1, NULL);

-- Users belong to public (gid 0) or to a group, whose uid and gid are the same.
INSERT INTO sysusers (uid, gid, name) VALUES (5, 0, 'alice'), (6, 0, 'bob'), (7, 16400, 'carol'), (16400, 16400, 'sales');

-- protecttype 205: Grant. action 193: Select, 195: Insert, 197: Update, 224: Execute; the
-- statement permissions, on no object (id 0), 198: Create Table, 207: Create View.
INSERT INTO sysprotects (id, uid, action, protecttype) VALUES
    (101, 5, 193, 205), (101, 16400, 193, 205), (101, 16400, 195, 205),
    (102, 6, 193, 205), (102, 16400, 197, 205),
    (103, 6, 193, 205),
    (104, 5, 224, 205), (104, 16400, 224, 205),
    (105, 7, 224, 205),
    (0, 5, 198, 205), (0, 16400, 207, 205);

-- indid 0: the heap of a table with no clustered index; 1: the clustered index; 2 to 254: others,
-- and statistics (status 64); 255: the table's text and image data.
INSERT INTO sysindexes (id, indid, name, keycnt, status) VALUES
    (101, 1, 'PK_Customers', 1, 18), (102, 0, 'Order Details', 0, 0), (102, 2, 'IX_OrderCustomer', 2, 2),
    (107, 0, 'Products', 0, 0), (107, 2, '_WA_Sys_Weight_0BC6C43E', 1, 64), (107, 255, 'tProducts', 0, 0);
INSERT INTO sysindexkeys (id, indid, colid, keyno) VALUES (101, 1, 1, 1), (102, 2, 1, 1), (102, 2, 2, 2);

CREATE TABLE Customers (CustomerId int NOT NULL PRIMARY KEY, Name varchar(40) NOT NULL, Country char(2));
INSERT INTO Customers VALUES (1, 'Ada', 'GB'), (2, 'Linus', 'FI'), (3, 'Grace', NULL);
CREATE TABLE [Order Details] (OrderId int NOT NULL, CustomerId int NOT NULL, Price decimal(10,2) NOT NULL, Note varchar(100),
    UNIQUE (OrderId, CustomerId));
INSERT INTO [Order Details] VALUES (1, 1, 12.50, NULL), (2, 3, 99.95, 'gift');
CREATE TABLE Products (ProductId int NOT NULL, Name nvarchar(50) NOT NULL, Weight float, Description ntext, Buyer nvarchar(128));
INSERT INTO Products VALUES (1, 'Tea', 0.25, NULL, 'alice');
