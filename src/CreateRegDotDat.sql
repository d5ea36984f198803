CREATE TABLE UserInfo (
    SoftwareTypeID nvarchar(50) NOT NULL PRIMARY KEY,
    UserID int,
    UserName nvarchar(100),
    Company nvarchar(100),
    Address1 nvarchar(100),
    Address2 nvarchar(100),
    Address3 nvarchar(100),
    Postcode nvarchar(20),
    Email nvarchar(100),
    Tel nvarchar(50),
    Mobile nvarchar(50),
    Fax nvarchar(50),
    VatNumber nvarchar(50),
    LicenceCode nvarchar(50),
    Password nvarchar(50),
    HashCode image,
    SupportExpiry datetime,
    LicenceExpiry datetime,
    LastUpdated datetime
)
GO
CREATE TABLE MetaData (
    MetaName nvarchar(100) NOT NULL PRIMARY KEY,
    MetaValue nvarchar(4000)
)
GO
CREATE TABLE Parameters (
    SoftwareTypeID nvarchar(50) NOT NULL,
    ParameterName nvarchar(100) NOT NULL,
    ParameterAlias nvarchar(100),
    ParameterValue nvarchar(4000),
    ParameterDate datetime
)
