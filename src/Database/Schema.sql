-- The tables and columns the program reads. Both SQL Server and the SQL Server stand-in
-- (stubs/SqlServer) run this as it is.
CREATE TABLE tblApplication (Id INTEGER PRIMARY KEY, option20 INTEGER);
CREATE TABLE tblGeneral (Id INTEGER PRIMARY KEY, Type INTEGER, Value1 NVARCHAR(255), Deleted INTEGER);
CREATE TABLE tblPeople (Id INTEGER PRIMARY KEY, Username NVARCHAR(50), Password NVARCHAR(64), UserType NVARCHAR(50));
