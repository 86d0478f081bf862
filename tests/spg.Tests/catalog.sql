-- The tests' own catalog for the SQL Server stand-in.
CREATE LOGIN tester WITH PASSWORD = 'Right1'
GO
CREATE DATABASE Shop
CREATE DATABASE Archive
GO
USE Shop
GO
CREATE TABLE Customers (
    CustomerId int IDENTITY(1, 1) NOT NULL PRIMARY KEY,
    Name nvarchar(40) NOT NULL,
    [Country Code] char(2) NULL,
    Credit decimal(10, 2) NULL
)
CREATE TABLE [dbo].[OrderLines] (
    OrderId int NOT NULL,
    Line smallint NOT NULL,
    Product varchar(30) NULL,
    CONSTRAINT PK_OrderLines PRIMARY KEY (OrderId, Line)
)
CREATE TABLE Tags (TagId int NOT NULL, Label nvarchar(20) NOT NULL, PRIMARY KEY (TagId, Label))
CREATE TABLE Scratch (Note nvarchar(100) NULL)
GO
CREATE VIEW CustomerNames AS SELECT Name FROM Customers
GO
