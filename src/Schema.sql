-- The office tables, with only the columns that FullAccounts reads, in MariaDB's syntax.
CREATE TABLE IF NOT EXISTS Contracts2 (
    ContractId VARCHAR(50) PRIMARY KEY,
    CompanyName VARCHAR(200),
    CompanyId VARCHAR(50),
    DisplayName VARCHAR(200),
    Username VARCHAR(100),
    OperativeId VARCHAR(50),
    ClientId VARCHAR(50),
    PAYE BIT,
    PayRollNo VARCHAR(50),
    PurchaseRef VARCHAR(100),
    ClientAccount VARCHAR(100),
    Location VARCHAR(200),
    SiteName VARCHAR(200),
    SiteReference VARCHAR(100),
    ContractType VARCHAR(50),
    Description VARCHAR(500),
    Segment VARCHAR(100),
    ShiftTimes VARCHAR(100),
    Shift VARCHAR(50),
    VATExempt BIT
);

CREATE TABLE IF NOT EXISTS TimeRegister (
    ContractId VARCHAR(50),
    OperativeId VARCHAR(50),
    StartTime DATETIME,
    UnitsWorked DECIMAL(10, 2),
    PayRate DECIMAL(10, 2),
    ChargeRate DECIMAL(10, 2)
);

CREATE TABLE IF NOT EXISTS Contacts (
    ContactId VARCHAR(50) PRIMARY KEY,
    DisplayName VARCHAR(200),
    FirstName VARCHAR(100),
    LastName VARCHAR(100),
    Address1 VARCHAR(200),
    Address2 VARCHAR(200),
    Address3 VARCHAR(200),
    City VARCHAR(100),
    Postcode VARCHAR(20),
    JobTitle VARCHAR(100),
    HomeCity VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS Candidates (
    ContactId VARCHAR(50) PRIMARY KEY,
    CSCSNo VARCHAR(50),
    NINumber VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS Contractors (
    ContactId VARCHAR(50),
    CompanyName VARCHAR(200),
    CompanyRegNo VARCHAR(50),
    CompanyVATNo VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS Addresses (
    ContactId VARCHAR(50),
    Address1 VARCHAR(200),
    Address2 VARCHAR(200),
    Address3 VARCHAR(200),
    City VARCHAR(100),
    Postcode VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS Companies (
    CompanyId VARCHAR(50) PRIMARY KEY,
    CompanyRegNo VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS ClientTerms (
    ClientId VARCHAR(50) PRIMARY KEY,
    BackOfficeRef VARCHAR(200)
);
