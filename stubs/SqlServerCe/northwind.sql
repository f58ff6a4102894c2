-- The publisher's small Northwind for the SQL Server CE stand-in's merge replication.
CREATE TABLE Employees (EmployeeID int PRIMARY KEY, LastName nvarchar(20), FirstName nvarchar(10), Address nvarchar(60), City nvarchar(15), Region nvarchar(15), PostalCode nvarchar(10), Country nvarchar(15));
INSERT INTO Employees VALUES (1, 'Davolio', 'Nancy', '507 - 20th Ave. E.', 'Seattle', 'WA', '98122', 'USA');
INSERT INTO Employees VALUES (2, 'Fuller', 'Andrew', '908 W. Capital Way', 'Tacoma', 'WA', '98401', 'USA');
INSERT INTO Employees VALUES (3, 'Leverling', 'Janet', '722 Moss Bay Blvd.', 'Kirkland', 'WA', '98033', 'USA');
INSERT INTO Employees VALUES (4, 'Peacock', 'Margaret', '4110 Old Redmond Rd.', 'Redmond', 'WA', '98052', 'USA');
INSERT INTO Employees VALUES (5, 'Buchanan', 'Steven', '14 Garrett Hill', 'London', NULL, 'SW1 8JR', 'UK');
CREATE TABLE Categories (CategoryID int PRIMARY KEY, CategoryName nvarchar(15));
INSERT INTO Categories VALUES (1, 'Beverages');
INSERT INTO Categories VALUES (2, 'Condiments');
INSERT INTO Categories VALUES (3, 'Confections');
CREATE TABLE Products (ProductID int PRIMARY KEY, ProductName nvarchar(40), CategoryID int, UnitPrice money, UnitsInStock smallint, UnitsOnOrder smallint, ReorderLevel smallint);
INSERT INTO Products VALUES (1, 'Chai', 1, 18.00, 39, 0, 10);
INSERT INTO Products VALUES (2, 'Chang', 1, 19.00, 17, 40, 25);
INSERT INTO Products VALUES (24, 'Guarana Fantastica', 1, 4.50, 20, 0, 0);
INSERT INTO Products VALUES (3, 'Aniseed Syrup', 2, 10.00, 13, 70, 25);
INSERT INTO Products VALUES (4, 'Chef Anton''s Cajun Seasoning', 2, 22.00, 53, 0, 0);
INSERT INTO Products VALUES (16, 'Pavlova', 3, 17.45, 29, 0, 10);
INSERT INTO Products VALUES (19, 'Teatime Chocolate Biscuits', 3, 9.20, 25, 0, 5);
