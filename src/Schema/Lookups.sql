-- Tables that only the program's own helpers (GlobalMethods) read and write, with the lookup rows
-- the conversions expect to find. The tables the storage library writes are in Tables.sql.

CREATE TABLE Options (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    OptionKey NVARCHAR(50) NULL,
    OptionValue NVARCHAR(255) NULL
);
GO

-- Images are written under resource_path\Images\.
INSERT INTO Options (OptionKey, OptionValue) VALUES ('resource_path', 'C:\Resources');
GO

-- Name is looked up by the conversions and is the department's folder under Images, Code is the
-- short name. The order gives the ids: 1 real property, 2 brands.
CREATE TABLE Departments (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(50) NULL,
    Code NVARCHAR(10) NULL
);
GO

INSERT INTO Departments (Name, Code) VALUES ('Real Property', 'OPR');
INSERT INTO Departments (Name, Code) VALUES ('Brands', 'BRANDS');
INSERT INTO Departments (Name, Code) VALUES ('Birth', 'BIRTH');
INSERT INTO Departments (Name, Code) VALUES ('Death', 'DEATH');
INSERT INTO Departments (Name, Code) VALUES ('Marriage', 'MARRIAGE');
GO

-- One audit row per stored document: EventSource 1 = document, EventType 0 = insert.
CREATE TABLE EventLogs (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocID INT NULL,
    DocNumber NVARCHAR(20) NULL,
    EventSource INT NULL,
    EventType INT NULL,
    EventDateTime DATETIME NULL
);
GO

CREATE TABLE ReceiptItems (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    ReceiptID INT NULL,
    DocID INT NULL,
    InstrumentID INT NULL,
    DepartmentID INT NULL,
    Amount DECIMAL(18,2) NULL
);
GO

CREATE TABLE Transactions (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    ReceiptID INT NULL,
    DocID INT NULL,
    Amount DECIMAL(18,2) NULL,
    TransactionDateTime DATETIME NULL
);
GO

CREATE TABLE Fees (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    ReceiptID INT NULL,
    DocID INT NULL,
    InstrumentID INT NULL,
    DepartmentID INT NULL,
    Amount DECIMAL(18,2) NULL
);
GO

CREATE TABLE States (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Code NVARCHAR(2) NULL,
    Name NVARCHAR(50) NULL
);
GO

INSERT INTO States (Code, Name) VALUES
    ('AL', 'Alabama'), ('AK', 'Alaska'), ('AZ', 'Arizona'), ('AR', 'Arkansas'), ('CA', 'California'),
    ('CO', 'Colorado'), ('CT', 'Connecticut'), ('DE', 'Delaware'), ('DC', 'District of Columbia'),
    ('FL', 'Florida'), ('GA', 'Georgia'), ('HI', 'Hawaii'), ('ID', 'Idaho'), ('IL', 'Illinois'),
    ('IN', 'Indiana'), ('IA', 'Iowa'), ('KS', 'Kansas'), ('KY', 'Kentucky'), ('LA', 'Louisiana'),
    ('ME', 'Maine'), ('MD', 'Maryland'), ('MA', 'Massachusetts'), ('MI', 'Michigan'), ('MN', 'Minnesota'),
    ('MS', 'Mississippi'), ('MO', 'Missouri'), ('MT', 'Montana'), ('NE', 'Nebraska'), ('NV', 'Nevada'),
    ('NH', 'New Hampshire'), ('NJ', 'New Jersey'), ('NM', 'New Mexico'), ('NY', 'New York'),
    ('NC', 'North Carolina'), ('ND', 'North Dakota'), ('OH', 'Ohio'), ('OK', 'Oklahoma'), ('OR', 'Oregon'),
    ('PA', 'Pennsylvania'), ('RI', 'Rhode Island'), ('SC', 'South Carolina'), ('SD', 'South Dakota'),
    ('TN', 'Tennessee'), ('TX', 'Texas'), ('UT', 'Utah'), ('VT', 'Vermont'), ('VA', 'Virginia'),
    ('WA', 'Washington'), ('WV', 'West Virginia'), ('WI', 'Wisconsin'), ('WY', 'Wyoming');
GO

CREATE TABLE CustomFieldGroups (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(50) NULL
);
GO

CREATE TABLE CustomFields (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    GroupID INT NULL,
    Name NVARCHAR(50) NULL
);
GO

-- Brand documents keep their animal type, brand location and description as custom fields.
INSERT INTO CustomFieldGroups (Name) VALUES ('BRANDS');
GO

INSERT INTO CustomFields (GroupID, Name) SELECT ID, 'ANIMAL TYPE' FROM CustomFieldGroups WHERE Name = 'BRANDS';
INSERT INTO CustomFields (GroupID, Name) SELECT ID, 'LOCATION' FROM CustomFieldGroups WHERE Name = 'BRANDS';
INSERT INTO CustomFields (GroupID, Name) SELECT ID, 'DESCRIPTION' FROM CustomFieldGroups WHERE Name = 'BRANDS';
GO
