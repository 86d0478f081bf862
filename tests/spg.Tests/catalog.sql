-- The tests' own catalog for the SQL Server stand-in.
CREATE LOGIN tester WITH PASSWORD = 'Right1'
GO
CREATE DATABASE Shop
CREATE DATABASE Archive
CREATE DATABASE Depot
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
    [Line No] smallint NOT NULL,
    Product varchar(30) NULL,
    CONSTRAINT PK_OrderLines PRIMARY KEY (OrderId, [Line No])
)
CREATE TABLE Tags (TagId int NOT NULL, Label nvarchar(20) NOT NULL, PRIMARY KEY (TagId, Label))
CREATE TABLE Tickets (TicketId int IDENTITY(1, 1) NOT NULL, Code char(4) NOT NULL PRIMARY KEY, Title nvarchar(50) NULL)
CREATE TABLE Scratch (Note nvarchar(100) NULL)
-- Long enough that its update script takes more than one printed page.
CREATE TABLE Wide (Id int PRIMARY KEY, Column1 int, Column2 int, Column3 int, Column4 int, Column5 int, Column6 int, Column7 int, Column8 int, Column9 int, Column10 int, Column11 int, Column12 int, Column13 int, Column14 int, Column15 int, Column16 int, Column17 int, Column18 int, Column19 int, Column20 int, Column21 int, Column22 int, Column23 int, Column24 int, Column25 int, Column26 int, Column27 int, Column28 int, Column29 int, Column30 int)
GO
CREATE SCHEMA Sales
GO
CREATE TABLE Sales.Orders (OrderId int IDENTITY(1, 1) NOT NULL PRIMARY KEY, Note nvarchar(20) NULL)
GO
CREATE VIEW CustomerNames AS SELECT Name FROM Customers
GO
USE Depot
GO
CREATE TABLE Bins (BinId int PRIMARY KEY)
GO
