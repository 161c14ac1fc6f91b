-- Tables the storage library (src/ConversionStorage/DataController.vb) writes. Columns carry the
-- names of the Domain classes' properties (src/ConversionStorage/Domain); every column but ID may be NULL.
-- The lookup tables that only the program's helpers use are in Lookups.sql.

-- Instrument types, looked up by name or code.
CREATE TABLE Instruments (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    InstrumentName NVARCHAR(255) NULL,
    Code NVARCHAR(255) NULL
);
GO

CREATE TABLE Subdivisions (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(255) NULL,
    Code NVARCHAR(255) NULL,
    Description NVARCHAR(4000) NULL,
    CityID INT NULL
);
GO

-- Looked up by ExternalID (the source customer code).
CREATE TABLE Customers (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    CustName NVARCHAR(255) NULL,
    Address1 NVARCHAR(255) NULL,
    Address2 NVARCHAR(255) NULL,
    City NVARCHAR(255) NULL,
    State NVARCHAR(255) NULL,
    Zip NVARCHAR(255) NULL,
    Phone NVARCHAR(255) NULL,
    Fax NVARCHAR(255) NULL,
    EMail NVARCHAR(255) NULL,
    Contact NVARCHAR(255) NULL,
    Credit BIT NULL,
    Debit BIT NULL,
    ExternalID NVARCHAR(255) NULL
);
GO

-- DocID repeats ID for the given SQL that selects by it (ProcessImages).
CREATE TABLE Documents (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocNumber NVARCHAR(20) NULL,
    DepartmentID INT NULL,
    DocumentDate DATETIME NULL,
    RecordDateTime DATETIME NULL,
    CustomerID INT NULL,
    ReceiptID INT NULL,
    ReceivedFrom NVARCHAR(255) NULL,
    ReturnTo NVARCHAR(255) NULL,
    ReturnAdd1 NVARCHAR(255) NULL,
    ReturnAdd2 NVARCHAR(255) NULL,
    ReturnCity NVARCHAR(255) NULL,
    ReturnState NVARCHAR(2) NULL,
    ReturnZip NVARCHAR(10) NULL,
    DateReturned DATETIME NULL,
    Pages INT NULL,
    Paid DECIMAL(18,2) NULL,
    Notes NVARCHAR(4000) NULL,
    Consideration DECIMAL(18,2) NULL,
    UCCDesc NVARCHAR(255) NULL,
    ReleasedBy NVARCHAR(255) NULL,
    FileNumber NVARCHAR(255) NULL,
    TitleNumber NVARCHAR(255) NULL,
    CreateDateTime DATETIME NULL,
    CreatorID INT NULL,
    LastModDateTime DATETIME NULL,
    LastModID INT NULL,
    ValidatedDate DATETIME NULL,
    ExpirationDate DATETIME NULL,
    MortgageAmount DECIMAL(18,2) NULL,
    eRecorded BIT NULL,
    DocID AS (ID)
);
GO

CREATE TABLE DocumentInstruments (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocumentId INT NULL,
    InstrumentId INT NULL,
    Book NVARCHAR(255) NULL,
    Page NVARCHAR(255) NULL,
    VolCert NVARCHAR(255) NULL
);
GO

-- DocumentID is the source image link of the document stored as DocID.
CREATE TABLE ConversionKeys (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocID INT NULL,
    DocumentID NVARCHAR(255) NULL,
    Department NVARCHAR(255) NULL,
    AttachmentID NVARCHAR(255) NULL
);
GO

CREATE TABLE ConversionLogs (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocID INT NULL,
    DocNumber NVARCHAR(255) NULL,
    OriginalValue NVARCHAR(4000) NULL,
    NewValue NVARCHAR(4000) NULL,
    Exception NVARCHAR(4000) NULL,
    InnerException NVARCHAR(4000) NULL,
    Comment NVARCHAR(4000) NULL,
    ConversionSection NVARCHAR(255) NULL,
    Type NVARCHAR(255) NULL
);
GO

CREATE TABLE Receipts (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    ReceiptNumber NVARCHAR(255) NULL,
    ReceiptDateTime DATETIME NULL,
    CreateDateTime DATETIME NULL,
    Amount DECIMAL(18,2) NULL
);
GO

-- PartyType 1 grantor, 2 grantee.
CREATE TABLE Parties (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocumentID INT NULL,
    PartyName NVARCHAR(255) NULL,
    PartyType INT NULL,
    SortOrder INT NULL
);
GO

CREATE TABLE Legals (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocID INT NULL,
    Notes NVARCHAR(4000) NULL,
    LegalSort INT NULL
);
GO

CREATE TABLE Images (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocID INT NULL,
    PageNumber INT NULL,
    FileName NVARCHAR(255) NULL,
    RelativePath NVARCHAR(255) NULL
);
GO

CREATE TABLE BirthAndDeath (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    DocID INT NULL,
    RecordType NVARCHAR(255) NULL,
    FirstName NVARCHAR(255) NULL,
    MiddleName NVARCHAR(255) NULL,
    LastName NVARCHAR(255) NULL,
    BirthDate DATETIME NULL,
    DeathDate DATETIME NULL,
    City NVARCHAR(255) NULL,
    County NVARCHAR(255) NULL,
    MotherName NVARCHAR(255) NULL,
    FatherName NVARCHAR(255) NULL
);
GO

CREATE TABLE CustomFieldValues (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    FieldID INT NULL,
    DocID INT NULL,
    FieldValue NVARCHAR(4000) NULL
);
GO

CREATE TABLE MarriageLicenses (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    LicenseNumber NVARCHAR(255) NULL,
    DocID INT NULL,
    RecordedDocID INT NULL,
    ApplicationDate DATETIME NULL,
    MarriageDate DATETIME NULL,
    IssuedBy INT NULL,
    IssuedByTitle NVARCHAR(255) NULL,
    IssuedByCounty NVARCHAR(255) NULL,
    CeremonyType NVARCHAR(255) NULL,
    AreApplicantsRelated BIT NULL,
    MaritalStatus NVARCHAR(255) NULL,
    HowRelated NVARCHAR(255) NULL,
    CeremonyCity NVARCHAR(255) NULL,
    CeremonyCounty NVARCHAR(255) NULL,
    CeremonyState INT NULL,
    ReturnedDate DATETIME NULL,
    ReturnedBy INT NULL,
    ReturnedByTitle NVARCHAR(255) NULL,
    ResidenceStreet NVARCHAR(255) NULL,
    ResidenceCity NVARCHAR(255) NULL,
    ResidenceState INT NULL,
    ResidenceZip NVARCHAR(255) NULL,
    HadCounciling BIT NULL,
    IssueDate DATETIME NULL,
    MarriageLocation NVARCHAR(255) NULL,
    RecordedDate DATETIME NULL,
    RecordedBy INT NULL,
    RecordeByTitle NVARCHAR(255) NULL,
    FiveDayWaiver BIT NULL,
    ThreeDayWaiver BIT NULL,
    CeremonyPerformedBy NVARCHAR(255) NULL,
    MailToStreet NVARCHAR(255) NULL,
    MailToCity NVARCHAR(255) NULL,
    MailToState INT NULL,
    MailToZip NVARCHAR(255) NULL,
    IsResident BIT NULL,
    MOMSApplicationID NVARCHAR(255) NULL,
    MasterControlNumber NVARCHAR(255) NULL,
    ContactEmailAddress NVARCHAR(255) NULL
);
GO

-- Type as MarriagePartiesValidator.Type (Bride, Groom).
CREATE TABLE MarriageParties (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    LicenseID INT NULL,
    Type INT NULL,
    FirstName NVARCHAR(255) NULL,
    MiddleName NVARCHAR(255) NULL,
    LastName NVARCHAR(255) NULL,
    Suffix NVARCHAR(255) NULL,
    AltFirstName NVARCHAR(255) NULL,
    AltMiddleName NVARCHAR(255) NULL,
    AltLastName NVARCHAR(255) NULL,
    SSN NVARCHAR(255) NULL,
    BirthName NVARCHAR(255) NULL,
    MaidenName NVARCHAR(255) NULL,
    POB NVARCHAR(255) NULL,
    Birthplace NVARCHAR(255) NULL,
    Street NVARCHAR(255) NULL,
    City NVARCHAR(255) NULL,
    State INT NULL,
    Zip NVARCHAR(255) NULL,
    ResidenceCounty NVARCHAR(255) NULL,
    PrevMarriageLocation NVARCHAR(255) NULL,
    ApproximateEndDate NVARCHAR(255) NULL,
    FelonyLocation NVARCHAR(255) NULL,
    CourtType NVARCHAR(255) NULL,
    ProofDescription NVARCHAR(255) NULL,
    BirthCounty NVARCHAR(255) NULL,
    BirthCity NVARCHAR(255) NULL,
    TelephoneNumber NVARCHAR(255) NULL,
    EmailAddress NVARCHAR(255) NULL,
    PreviousPartner NVARCHAR(255) NULL,
    ProofTypeID INT NULL,
    RaceID INT NULL,
    EndReasonID INT NULL,
    MarriageCount INT NULL,
    College INT NULL,
    Education INT NULL,
    Gender NVARCHAR(255) NULL,
    ProofAge NVARCHAR(255) NULL,
    Classification NVARCHAR(255) NULL,
    DOB DATETIME NULL,
    DateEnded DATETIME NULL,
    HasFelonyConviction BIT NULL,
    IsFirstMarriage BIT NULL,
    OtherNotMarried BIT NULL,
    VoluntaryContribution BIT NULL,
    EitherMarried BIT NULL,
    RelatedToApplicant BIT NULL,
    DelinquentSupport BIT NULL,
    DivorcedLast30 BIT NULL
);
GO

-- Type as MarriageWitnessesValidator.Type.
CREATE TABLE MarriageWitnesses (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    LicenseID INT NULL,
    Type INT NULL,
    Name NVARCHAR(255) NULL,
    FirstName NVARCHAR(255) NULL,
    LastName NVARCHAR(255) NULL,
    Title NVARCHAR(255) NULL,
    CredentialsRecorded NVARCHAR(255) NULL,
    Street NVARCHAR(255) NULL,
    City NVARCHAR(255) NULL,
    State INT NULL,
    Zip NVARCHAR(255) NULL,
    County NVARCHAR(255) NULL,
    TelephoneNumber NVARCHAR(255) NULL
);
GO

-- Type 1 father, 2 mother, 3 guardian.
CREATE TABLE MarriagePartyParents (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    PartyID INT NULL,
    Type INT NULL,
    FirstName NVARCHAR(255) NULL,
    MiddleName NVARCHAR(255) NULL,
    LastName NVARCHAR(255) NULL,
    FullName NVARCHAR(255) NULL,
    MaidenName NVARCHAR(255) NULL,
    POB INT NULL,
    Location NVARCHAR(255) NULL,
    Address NVARCHAR(255) NULL,
    City NVARCHAR(255) NULL,
    State INT NULL,
    Zip NVARCHAR(255) NULL
);
GO

-- Folders: ParentID 0 at the root.
CREATE TABLE BookVault (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(255) NULL,
    ParentID INT NULL
);
GO

CREATE TABLE BookVaultImages (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    BookVaultListingID INT NULL,
    PageNumber INT NULL,
    FileName NVARCHAR(255) NULL,
    RelativePath NVARCHAR(255) NULL
);
GO

-- Folders: ParentID 0 at the root.
CREATE TABLE HistoricalIndexListings (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    Name NVARCHAR(255) NULL,
    ParentID INT NULL
);
GO

CREATE TABLE HistoricalIndexImages (
    ID INT IDENTITY(1,1) PRIMARY KEY,
    IndexListingID INT NULL,
    PageNumber INT NULL,
    FileName NVARCHAR(255) NULL,
    RelativePath NVARCHAR(255) NULL
);
GO
