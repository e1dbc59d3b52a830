-- Employees database: the tables that Hasher, AuthentificationAccess and RolesAccess use.
-- sqlite3 Northwind.mdb < Northwind.sql makes the file that the OLE DB stand-in opens.
CREATE TABLE Employees (LastName TEXT, Hash TEXT, Expire TEXT);
CREATE TABLE RolesDesEmployes (Employees TEXT, NomDuRole TEXT);
INSERT INTO Employees (LastName) VALUES ('Davolio'), ('Fuller');
INSERT INTO RolesDesEmployes VALUES ('Davolio', 'Ventes'), ('Davolio', 'Gestion');
