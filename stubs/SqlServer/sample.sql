-- Sample catalog for the SQL Server stand-in. Log in with SQL Server security as spg, password Secret1.
CREATE LOGIN spg WITH PASSWORD = 'Secret1'
GO
CREATE DATABASE Shop
GO
CREATE DATABASE Library
GO
USE Shop
GO
CREATE TABLE [dbo].[Customers] (
    [CustomerId] int IDENTITY(1, 1) NOT NULL PRIMARY KEY,
    [Name] nvarchar(40) NOT NULL UNIQUE,
    [Country Code] char(2) NULL,
    [Credit Limit] decimal(10, 2) NULL DEFAULT (0)
)
GO
CREATE TABLE [dbo].[OrderLines] (
    [OrderId] int NOT NULL,
    [Line] smallint NOT NULL,
    [CustomerId] int NOT NULL REFERENCES [dbo].[Customers] ([CustomerId]),
    [Product] varchar(30) NOT NULL,
    [Quantity] int NOT NULL CHECK ([Quantity] > 0),
    [Price] numeric(12, 4) NULL,
    CONSTRAINT [PK_OrderLines] PRIMARY KEY CLUSTERED ([OrderId], [Line])
)
GO
CREATE TABLE [dbo].[Notes] ([Text] nvarchar(200) NULL)
GO
CREATE VIEW [dbo].[CustomerNames] AS SELECT [Name] FROM [dbo].[Customers]
GO
USE Library
GO
CREATE TABLE [dbo].[BookAuthors] (
    [BookId] int NOT NULL,
    [AuthorId] int NOT NULL,
    CONSTRAINT [PK_BookAuthors] PRIMARY KEY ([BookId], [AuthorId])
)
GO
CREATE TABLE [dbo].[Books] (
    [BookId] int IDENTITY(1, 1) NOT NULL,
    [Title] nvarchar(100) NOT NULL,
    [Isbn] char(13) NULL,
    CONSTRAINT [PK_Books] PRIMARY KEY ([BookId]),
    CONSTRAINT [UQ_Books_Isbn] UNIQUE ([Isbn])
)
GO
