-- Part of the SQL Server stand-in (see OleDb.vb): the Sample database, as its catalog rows and,
-- for its two tables, as real tables with a few rows. Run after catalog.sql.
INSERT INTO systypes (xtype, name) VALUES (56, 'int'), (106, 'decimal'), (167, 'varchar'), (175, 'char');

INSERT INTO sysobjects (id, name, type) VALUES
    (101, 'Customers', 'U'), (102, 'Order Details', 'U'), (103, 'CustomerOrders', 'V'),
    (104, 'GetCustomer', 'P'), (105, 'AddOrder', 'P'), (106, 'Customers_Insert', 'TR');

-- status 8: the column takes NULL.
INSERT INTO syscolumns (id, colid, name, xtype, length, prec, scale, status) VALUES
    (101, 1, 'CustomerId', 56, 4, 10, 0, 0),
    (101, 2, 'Name', 167, 40, 40, NULL, 0),
    (101, 3, 'Country', 175, 2, 2, NULL, 8),
    (102, 1, 'OrderId', 56, 4, 10, 0, 0),
    (102, 2, 'CustomerId', 56, 4, 10, 0, 0),
    (102, 3, 'Price', 106, 9, 10, 2, 0),
    (102, 4, 'Note', 167, 100, 100, NULL, 8),
    (103, 1, 'Name', 167, 40, 40, NULL, 0),
    (103, 2, 'Price', 106, 9, 10, 2, 0);

INSERT INTO syscomments (id, colid, text) VALUES
    (103, 1, 'CREATE VIEW CustomerOrders AS SELECT c.Name, d.Price FROM Customers c, [Order Details] d WHERE c.CustomerId = d.CustomerId'),
    (104, 1, 'CREATE PROCEDURE GetCustomer @CustomerId int AS SELECT * FROM Customers WHERE CustomerId = @CustomerId'),
    (105, 1, 'CREATE PROCEDURE AddOrder @OrderId int, @CustomerId int, @Price decimal(10,2) AS'),
    (105, 2, 'INSERT INTO [Order Details] (OrderId, CustomerId, Price) VALUES (@OrderId, @CustomerId, @Price)'),
    (106, 1, 'CREATE TRIGGER Customers_Insert ON Customers FOR INSERT AS UPDATE Customers SET Country = ''GB'' WHERE Country IS NULL');

-- Users belong to public (gid 0) or to a group, whose uid and gid are the same.
INSERT INTO sysusers (uid, gid, name) VALUES (5, 0, 'alice'), (6, 0, 'bob'), (7, 16400, 'carol'), (16400, 16400, 'sales');

-- protecttype 205: Grant. action 193: Select, 195: Insert, 197: Update, 224: Execute.
INSERT INTO sysprotects (id, uid, action, protecttype) VALUES
    (101, 5, 193, 205), (101, 16400, 193, 205), (101, 16400, 195, 205),
    (102, 6, 193, 205), (102, 16400, 197, 205),
    (103, 6, 193, 205),
    (104, 5, 224, 205), (104, 16400, 224, 205),
    (105, 7, 224, 205);

-- indid 0: the heap of a table with no clustered index; 1: the clustered index; 2 on: others.
INSERT INTO sysindexes (id, indid, name, keycnt) VALUES
    (101, 1, 'PK_Customers', 1), (102, 0, 'Order Details', 0), (102, 2, 'IX_OrderCustomer', 2);
INSERT INTO sysindexkeys (id, indid, colid, keyno) VALUES (101, 1, 1, 1), (102, 2, 1, 1), (102, 2, 2, 2);

CREATE TABLE Customers (CustomerId int NOT NULL PRIMARY KEY, Name varchar(40) NOT NULL, Country char(2));
INSERT INTO Customers VALUES (1, 'Ada', 'GB'), (2, 'Linus', 'FI'), (3, 'Grace', NULL);
CREATE TABLE [Order Details] (OrderId int NOT NULL, CustomerId int NOT NULL, Price decimal(10,2) NOT NULL, Note varchar(100),
    UNIQUE (OrderId, CustomerId));
INSERT INTO [Order Details] VALUES (1, 1, 12.50, NULL), (2, 3, 99.95, 'gift');
