-- Stand-in for Microsoft SQL Server, used because no SQL Server can be had on this machine.
-- Sample catalog for stubs/SqlServer: run by SqlServer.exe at start (batches end at GO lines).
CREATE DATABASE Shop
GO
USE Shop
GO
CREATE TABLE Countries (
    CountryCode nchar(5) NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL
)
GO
CREATE TABLE Customers (
    CustomerId int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    FirstName nvarchar(50) NOT NULL,
    LastName nvarchar(50) NOT NULL,
    [Postal Code] nvarchar(10) NULL,
    CountryCode nchar(5) NULL,
    Notes nvarchar(MAX) NULL,
    Photo varbinary(MAX) NULL,
    Balance decimal(10,2) NOT NULL DEFAULT (0),
    FullName AS (CAST(FirstName + N' ' + LastName AS nvarchar(101))),
    timestamp timestamp NOT NULL
)
GO
CREATE TABLE sysdiagrams (
    diagram_id int IDENTITY NOT NULL PRIMARY KEY,
    name sysname NOT NULL,
    principal_id int NOT NULL,
    version int NULL,
    definition varbinary(MAX) NULL
)
GO
CREATE PROCEDURE SelectCountries
AS
SELECT CountryCode, Name FROM Countries
GO
CREATE DATABASE Accounting
GO
USE [Accounting]
GO
CREATE TABLE Invoices (
    InvoiceId int IDENTITY(1000,1) NOT NULL PRIMARY KEY,
    CustomerId int NOT NULL,
    Total money NOT NULL,
    IssuedOn datetime NOT NULL
)
GO
CREATE DATABASE Archive
GO
ALTER DATABASE Archive SET OFFLINE
GO
