-- Part of the SQL Server stand-in (see OleDb.vb): SQL Server's catalog tables as plain SQLite
-- tables, with the columns the schema provider reads. Names compare without regard to case, as
-- on a server with the default collation.
CREATE TABLE sysobjects (id int PRIMARY KEY, name varchar(128) COLLATE NOCASE NOT NULL, type char(2) NOT NULL);
CREATE TABLE syscolumns (id int NOT NULL, colid smallint NOT NULL, name varchar(128) COLLATE NOCASE NOT NULL,
    xtype tinyint NOT NULL, xusertype smallint NOT NULL, length smallint NOT NULL, prec smallint, scale int, status tinyint NOT NULL);
CREATE TABLE systypes (xtype tinyint NOT NULL, xusertype smallint NOT NULL, name varchar(128) NOT NULL);
CREATE TABLE sysusers (uid smallint PRIMARY KEY, gid smallint NOT NULL, name varchar(128) COLLATE NOCASE NOT NULL);
CREATE TABLE sysprotects (id int NOT NULL, uid smallint NOT NULL, action tinyint NOT NULL, protecttype tinyint NOT NULL);
CREATE TABLE sysindexes (id int NOT NULL, indid smallint NOT NULL, name varchar(128) COLLATE NOCASE NOT NULL, keycnt smallint NOT NULL, status int NOT NULL);
CREATE TABLE sysindexkeys (id int NOT NULL, indid smallint NOT NULL, colid smallint NOT NULL, keyno smallint NOT NULL);
CREATE TABLE syscomments (id int NOT NULL, colid smallint NOT NULL, text nvarchar(4000));
