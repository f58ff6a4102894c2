-- The SQL Server stand-in's small Northwind. SQLite keeps no stored procedures, so the procedure
-- [Ten Most Expensive Products] is the view of that name, which a call selects from.
CREATE TABLE Customers (CustomerID nchar(5) PRIMARY KEY, CompanyName nvarchar(40), ContactName nvarchar(30), City nvarchar(15), Country nvarchar(15));
INSERT INTO Customers VALUES ('ALFKI', 'Alfreds Futterkiste', 'Maria Anders', 'Berlin', 'Germany');
INSERT INTO Customers VALUES ('ANATR', 'Ana Trujillo Emparedados y helados', 'Ana Trujillo', 'Mexico D.F.', 'Mexico');
INSERT INTO Customers VALUES ('ANTON', 'Antonio Moreno Taqueria', 'Antonio Moreno', 'Mexico D.F.', 'Mexico');
INSERT INTO Customers VALUES ('AROUT', 'Around the Horn', 'Thomas Hardy', 'London', 'UK');
INSERT INTO Customers VALUES ('BERGS', 'Berglunds snabbkop', 'Christina Berglund', 'Lulea', 'Sweden');
INSERT INTO Customers VALUES ('BLAUS', 'Blauer See Delikatessen', 'Hanna Moos', 'Mannheim', 'Germany');
INSERT INTO Customers VALUES ('BONAP', 'Bon app''', 'Laurence Lebihan', 'Marseille', 'France');
INSERT INTO Customers VALUES ('BOTTM', 'Bottom-Dollar Markets', 'Elizabeth Lincoln', 'Tsawassen', 'Canada');
INSERT INTO Customers VALUES ('CACTU', 'Cactus Comidas para llevar', 'Patricio Simpson', 'Buenos Aires', 'Argentina');
INSERT INTO Customers VALUES ('DRACD', 'Drachenblut Delikatessen', 'Sven Ottlieb', 'Aachen', 'Germany');
INSERT INTO Customers VALUES ('EASTC', 'Eastern Connection', 'Ann Devon', 'London', 'UK');
INSERT INTO Customers VALUES ('FRANK', 'Frankenversand', 'Peter Franken', 'Munchen', 'Germany');
INSERT INTO Customers VALUES ('GOURL', 'Gourmet Lanchonetes', 'Andre Fonseca', 'Campinas', 'Brazil');
INSERT INTO Customers VALUES ('HANAR', 'Hanari Carnes', 'Mario Pontes', 'Rio de Janeiro', 'Brazil');
INSERT INTO Customers VALUES ('ISLAT', 'Island Trading', 'Helen Bennett', 'Cowes', 'UK');
INSERT INTO Customers VALUES ('LAZYK', 'Lazy K Kountry Store', 'John Steel', 'Walla Walla', 'USA');
INSERT INTO Customers VALUES ('QUICK', 'QUICK-Stop', 'Horst Kloss', 'Cunewalde', 'Germany');
CREATE TABLE Products (ProductID int PRIMARY KEY, ProductName nvarchar(40), UnitPrice money);
INSERT INTO Products VALUES (1, 'Chai', 18.00);
INSERT INTO Products VALUES (2, 'Chang', 19.00);
INSERT INTO Products VALUES (3, 'Aniseed Syrup', 10.00);
INSERT INTO Products VALUES (9, 'Mishi Kobe Niku', 97.00);
INSERT INTO Products VALUES (16, 'Pavlova', 17.45);
INSERT INTO Products VALUES (18, 'Carnarvon Tigers', 62.50);
INSERT INTO Products VALUES (20, 'Sir Rodney''s Marmalade', 81.00);
INSERT INTO Products VALUES (28, 'Rossle Sauerkraut', 45.60);
INSERT INTO Products VALUES (29, 'Thuringer Rostbratwurst', 123.79);
INSERT INTO Products VALUES (38, 'Cote de Blaye', 263.50);
INSERT INTO Products VALUES (43, 'Ipoh Coffee', 46.00);
INSERT INTO Products VALUES (51, 'Manjimup Dried Apples', 53.00);
INSERT INTO Products VALUES (59, 'Raclette Courdavault', 55.00);
INSERT INTO Products VALUES (62, 'Tarte au sucre', 49.30);
CREATE VIEW [Ten Most Expensive Products] AS
  SELECT ProductName AS TenMostExpensiveProducts, UnitPrice FROM Products ORDER BY UnitPrice DESC LIMIT 10;
