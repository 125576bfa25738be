CREATE TABLE Template (
    TemplateID int IDENTITY(1,1) PRIMARY KEY,
    RecordID varchar(16),
    FileName varchar(254),
    FileType varchar(4),
    Descript varchar(255)
);
CREATE TABLE Document (
    DocumentID int IDENTITY(1,1) PRIMARY KEY,
    RecordID varchar(16),
    Subject varchar(254),
    Author varchar(64),
    FileType varchar(4),
    FileDate datetime,
    Status varchar(4),
    HTMLPath varchar(128)
);
CREATE TABLE BookMarks (
    BookMarkID int IDENTITY(1,1) PRIMARY KEY,
    BookMarkName nvarchar(120),
    BookMarkDesc nvarchar(120),
    BookMarkText nvarchar(200)
);
CREATE TABLE Signature (
    SignatureID int IDENTITY(1,1) PRIMARY KEY,
    UserName varchar(16),
    PassWord varchar(32),
    MarkName varchar(64),
    MarkType varchar(8),
    MarkBody image,
    MarkSize int,
    MarkDate datetime
);
