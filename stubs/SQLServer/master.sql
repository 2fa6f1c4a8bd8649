-- Part of the SQL Server stand-in (see OleDb.vb): the server's master database, with the rows of
-- spt_values that name protect types and actions (type 'T').
CREATE TABLE spt_values (name varchar(35), number int NOT NULL, type char(3) NOT NULL);
INSERT INTO spt_values (name, number, type) VALUES
    ('References', 26, 'T'), ('Select', 193, 'T'), ('Insert', 195, 'T'), ('Delete', 196, 'T'),
    ('Update', 197, 'T'), ('Execute', 224, 'T'), ('Grant_WGO', 204, 'T'), ('Grant', 205, 'T'),
    ('Deny', 206, 'T'), ('Create Table', 198, 'T'), ('Create View', 207, 'T');
