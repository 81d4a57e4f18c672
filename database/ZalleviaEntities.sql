-- 007 ObjectRepository ------------------------------------------------------------------------
-- The object repository of 007: packages and their objects, the two metadata procedures that
-- 007's ObjectRepositoryMetaDataCache calls, and the two views its ObjectFileBrowser lists.
-- 007's other procedures and columns are named in hidden text and are not served. The column
-- names of the metadata rows are 007's own plain names (clsObjectRepository), and both procedures
-- give the same columns in the same order (the cache copies a row by position).
CREATE TABLE ObjectPackages (
    ID int NOT NULL PRIMARY KEY,
    Name nvarchar(50) NOT NULL,
    ContextID int NOT NULL DEFAULT -1,
    DownloadPath nvarchar(255) NOT NULL DEFAULT '',
    ContextDownloadPath nvarchar(255) NOT NULL DEFAULT '',
    PackageProcess nvarchar(50) NOT NULL DEFAULT '')
GO
CREATE TABLE ObjectRepositoryObjects (
    ID int NOT NULL PRIMARY KEY,
    Name nvarchar(50) NOT NULL,
    ObjectPackageID int NOT NULL REFERENCES ObjectPackages (ID),
    ObjectTypeID int NOT NULL DEFAULT 1,
    Access nvarchar(20) NOT NULL DEFAULT 'DBBLOB',
    ObjectAccessMethodID int NOT NULL DEFAULT 4,
    AlwaysCheckForUpdates bit NOT NULL DEFAULT 0,
    AutoRegister bit NOT NULL DEFAULT 0,
    RegCmd nvarchar(255) NOT NULL DEFAULT '',
    HasRelatedObjects bit NOT NULL DEFAULT 0,
    ActualCount bigint NOT NULL DEFAULT 0,
    Bytes bigint NOT NULL DEFAULT 0,
    LocalName nvarchar(255) NOT NULL,
    DownloadPath nvarchar(255) NOT NULL DEFAULT '',
    ServerLocation nvarchar(255) NOT NULL DEFAULT '',
    ServerResource nvarchar(255) NOT NULL DEFAULT '',
    InternalVersion nvarchar(20) NOT NULL DEFAULT '1')
GO
CREATE VIEW vwObjectPackages AS
    SELECT ID, Name, ContextID FROM ObjectPackages
GO
CREATE VIEW vwObjectRepositoryObjects AS
    SELECT ID, Name, ObjectPackageID, ObjectTypeID FROM ObjectRepositoryObjects
GO
CREATE VIEW vwObjectRepositoryMetaData AS
    SELECT o.ID, o.Name AS ObjectName, p.Name AS PackageName, o.Access, o.ObjectAccessMethodID,
           o.AlwaysCheckForUpdates, o.AutoRegister, o.RegCmd, p.PackageProcess, o.HasRelatedObjects,
           o.ActualCount, o.Bytes, o.LocalName, o.DownloadPath, p.ContextDownloadPath,
           p.DownloadPath AS PackageDownloadPath, o.ServerLocation, o.ServerResource,
           o.InternalVersion, o.ObjectTypeID
    FROM ObjectRepositoryObjects o JOIN ObjectPackages p ON p.ID = o.ObjectPackageID
GO
CREATE PROCEDURE spApp_ObjectRepositoryGetAllMetaData AS
    SELECT * FROM vwObjectRepositoryMetaData
GO
CREATE PROCEDURE spApp_ObjectRepositoryGet @ID int AS
    SELECT * FROM vwObjectRepositoryMetaData WHERE ID = @ID
GO

-- 001 Application -------------------------------------------------------------------------------
-- The entity of the applications (base view vwApplications), whose records 001's tests name and
-- look up.
CREATE TABLE Applications (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL)
GO
CREATE VIEW vwApplications AS
    SELECT ID, Name FROM Applications
GO
INSERT INTO Applications (ID, Name) VALUES (1, 'Sales')
INSERT INTO Applications (ID, Name) VALUES (2, 'Service Desk')
GO
-- The plug-ins of each entity (EntityInfo.GetEntityPlugIn): type 1 viewer, 2 data, 3 duplicate
-- check, 4 extension, 5 verification, 6 find, 7 merge. The data plug-in of Applications (entity
-- 1) names an assembly and no class.
CREATE TABLE EntityPlugIns (
    ID bigint NOT NULL PRIMARY KEY,
    EntityID bigint NOT NULL,
    PlugInTypeID int NOT NULL,
    PlugInTypeName nvarchar(50) NOT NULL,
    ObjectName nvarchar(255) NOT NULL DEFAULT '',
    ObjectTypeID int NOT NULL DEFAULT 0,
    AssemblyName nvarchar(255) NOT NULL DEFAULT '',
    ClassName nvarchar(255) NOT NULL DEFAULT '')
GO
CREATE VIEW vwEntityPlugIns AS
    SELECT EntityID, PlugInTypeID, PlugInTypeName, ObjectName, ObjectTypeID, AssemblyName, ClassName FROM EntityPlugIns
GO
INSERT INTO EntityPlugIns (ID, EntityID, PlugInTypeID, PlugInTypeName, AssemblyName) VALUES (1, 1, 2, 'Data', 'ZalleviaApplicationsData')
GO
-- The permissions of each user on each entity (EntityInfo.GetPermissions; GetAttachmentPermissions
-- also passes @CategoryID). User 1 may do everything with Applications: the licence check still
-- decides.
CREATE TABLE EntityUserPermissions (
    EntityID bigint NOT NULL,
    UserID bigint NOT NULL,
    [Read] bit NOT NULL,
    [Create] bit NOT NULL,
    [Edit] bit NOT NULL,
    [Delete] bit NOT NULL,
    Merge bit NOT NULL,
    ObjectViewer bit NOT NULL,
    ApplyInPlaceEditing bit NOT NULL,
    InPlaceEditingStartLocation nvarchar(20) NOT NULL,
    InPlaceEditingMode bit NOT NULL,
    PRIMARY KEY (EntityID, UserID))
GO
INSERT INTO EntityUserPermissions VALUES (1, 1, 1, 1, 1, 1, 1, 1, 1, 'GRID', 0)
GO
CREATE PROCEDURE spGetEntityPermissions @EntityID bigint, @UserListID bigint, @CategoryID bigint = -1 AS
    SELECT [Read], [Create], [Edit], [Delete], Merge, ObjectViewer, ApplyInPlaceEditing, InPlaceEditingStartLocation, InPlaceEditingMode
    FROM EntityUserPermissions WHERE EntityID = @EntityID AND UserID = @UserListID
GO

-- 005 Licensing ---------------------------------------------------------------------------------
-- The licenses that the older LicensingManager reads with its plain SQL (Licensing5Manager's SQL
-- is hidden and not served). No LicenseKey is a vendor key: none ships, so no license verifies.
-- In vwZalleviaLicenseUserAssignments the ID is the license's, as LicensingManager reads it.
CREATE TABLE ZalleviaLicenses (
    ID bigint NOT NULL PRIMARY KEY,
    LicenseType nvarchar(50) NOT NULL,
    LicenseMode nvarchar(50) NOT NULL,
    DateGranted datetime NOT NULL,
    ExpirationDate datetime NULL,
    CustomerName nvarchar(100) NOT NULL,
    CustomerKey nvarchar(50) NOT NULL,
    LicenseNumber nvarchar(50) NOT NULL,
    LicenseKey nvarchar(max) NOT NULL,
    IsActive bit NOT NULL DEFAULT 1,
    IsPublic bit NOT NULL DEFAULT 0)
GO
-- Assignments are made and deactivated by the procedures of database/ZalleviaUsers.sql.
CREATE TABLE ZalleviaLicenseUserAssignments (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    LicenseID bigint NOT NULL REFERENCES ZalleviaLicenses (ID),
    LicenseUserID bigint NOT NULL,
    IsActive bit NOT NULL DEFAULT 1,
    ActivationDate datetime NULL,
    DeactivationDate datetime NULL,
    DeactivationReason nvarchar(max) NULL)
GO
CREATE TABLE ZalleviaUserProfiles (
    ID bigint NOT NULL PRIMARY KEY,
    AdminSystem nvarchar(5) NOT NULL DEFAULT 'FALSE')
GO
CREATE VIEW vwZalleviaLicenseData AS
    SELECT * FROM ZalleviaLicenses
GO
CREATE VIEW vwZalleviaLicense AS
    SELECT l.ID, l.LicenseType, l.ExpirationDate, l.IsActive, l.IsPublic, a.LicenseUserID
    FROM ZalleviaLicenses l LEFT JOIN ZalleviaLicenseUserAssignments a ON a.LicenseID = l.ID AND a.IsActive = 1
GO
CREATE VIEW vwZalleviaLicenseUserAssignments AS
    SELECT l.*, a.LicenseID, a.LicenseUserID, a.IsActive AS LicenseIsActive
    FROM ZalleviaLicenseUserAssignments a JOIN ZalleviaLicenses l ON l.ID = a.LicenseID
GO
CREATE VIEW vwZalleviaUsers AS
    SELECT ID, AdminSystem FROM ZalleviaUserProfiles
GO
INSERT INTO ZalleviaLicenses (ID, LicenseType, LicenseMode, DateGranted, ExpirationDate, CustomerName, CustomerKey, LicenseNumber, LicenseKey)
    VALUES (1, 'Client Access', 'Production', '2024-01-01', '2099-12-31', 'Test Customer', 'CUST-1', 'CA-0001', 'no vendor key')
INSERT INTO ZalleviaLicenses (ID, LicenseType, LicenseMode, DateGranted, ExpirationDate, CustomerName, CustomerKey, LicenseNumber, LicenseKey)
    VALUES (2, 'Temporary', 'Production', '2024-01-01', '2099-12-31', 'Test Customer', 'CUST-1', 'TMP-0001', 'no vendor key')
INSERT INTO ZalleviaUserProfiles (ID, AdminSystem) VALUES (601, 'FALSE')
GO

-- 002 GenericEntity -----------------------------------------------------------------------------
-- The entities of 002's tests, whose metadata the tests hand to 010's cache: GE Orders (21) with
-- unique titles, its extender GE Order Notes (22), linked through OrderID, and its sub-type GE Order
-- Lines (23); their tables, base views and the record procedures the metadata names; the sub-types
-- of each entity; and user 1's rights on all three.
CREATE TABLE GEOrders (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Title nvarchar(100) NOT NULL UNIQUE,
    Qty int NULL)
GO
CREATE VIEW vwGEOrders AS
    SELECT ID, Title, Qty FROM GEOrders
GO
CREATE PROCEDURE spGEOrdersCreate @ID bigint OUTPUT, @Title nvarchar(100), @Qty int AS
BEGIN
    INSERT INTO GEOrders (Title, Qty) VALUES (@Title, @Qty)
    SET @ID = SCOPE_IDENTITY()
END
GO
CREATE PROCEDURE spGEOrdersDelete @ID bigint AS
    DELETE FROM GEOrders WHERE ID = @ID
GO
CREATE TABLE GEOrderNotes (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    OrderID bigint NOT NULL,
    Note nvarchar(200) NULL)
GO
CREATE VIEW vwGEOrderNotes AS
    SELECT ID, OrderID, Note FROM GEOrderNotes
GO
CREATE PROCEDURE spGEOrderNotesCreate @ID bigint OUTPUT, @OrderID bigint, @Note nvarchar(200) AS
BEGIN
    INSERT INTO GEOrderNotes (OrderID, Note) VALUES (@OrderID, @Note)
    SET @ID = SCOPE_IDENTITY()
END
GO
CREATE TABLE GESubTypes (
    EntityID bigint NOT NULL,
    Name nvarchar(100) NOT NULL)
GO
INSERT INTO GESubTypes (EntityID, Name) VALUES (21, 'GE Order Lines')
INSERT INTO EntityUserPermissions VALUES (21, 1, 1, 1, 1, 1, 1, 1, 1, 'GRID', 0)
INSERT INTO EntityUserPermissions VALUES (22, 1, 1, 1, 1, 1, 1, 1, 1, 'GRID', 0)
INSERT INTO EntityUserPermissions VALUES (23, 1, 1, 1, 1, 1, 1, 1, 1, 'GRID', 0)
GO

-- 008 GalneTia ------------------------------------------------------------------------------------
-- What the synchronizer reads with plain SQL: two packages and three objects of the repository
-- (007's tables above, listed through vwObjectRepositoryObjects and vwObjectPackages); the entities
-- Sync Repository Objects (a named set of objects) and Sync Repository Object Files (its objects,
-- IsDownloadable the text 'true' or 'false'), whose base views the synchronizer finds through the
-- entity metadata; and the related sets of a set. vwSyncRepositoryObjects is also the view whose
-- presence in the connection's database (the entities database) turns the configured sets on.
INSERT INTO ObjectPackages (ID, Name) VALUES (801, 'Desktop')
INSERT INTO ObjectPackages (ID, Name) VALUES (802, 'Bootfiles')
INSERT INTO ObjectRepositoryObjects (ID, Name, ObjectPackageID, LocalName) VALUES (811, 'Shell', 801, 'Shell.exe')
INSERT INTO ObjectRepositoryObjects (ID, Name, ObjectPackageID, LocalName) VALUES (812, 'Reports', 801, 'Reports.dll')
INSERT INTO ObjectRepositoryObjects (ID, Name, ObjectPackageID, LocalName) VALUES (813, 'Loader', 802, 'Loader.dll')
GO
CREATE TABLE SyncRepositoryObjects (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL UNIQUE)
GO
CREATE VIEW vwSyncRepositoryObjects AS
    SELECT ID, Name FROM SyncRepositoryObjects
GO
CREATE TABLE SyncRepositoryObjectFiles (
    ID bigint NOT NULL PRIMARY KEY,
    SyncRepositoryObjectID bigint NOT NULL REFERENCES SyncRepositoryObjects (ID),
    ObjectID int NOT NULL REFERENCES ObjectRepositoryObjects (ID),
    IsDownloadable nvarchar(5) NOT NULL DEFAULT 'true')
GO
CREATE VIEW vwSyncRepositoryObjectFiles AS
    SELECT ID, SyncRepositoryObjectID, ObjectID, IsDownloadable FROM SyncRepositoryObjectFiles
GO
CREATE TABLE SyncRepositoryRelatedSyncs (
    SyncRepositoryObjectID bigint NOT NULL REFERENCES SyncRepositoryObjects (ID),
    RelatedSyncID bigint NOT NULL REFERENCES SyncRepositoryObjects (ID),
    PRIMARY KEY (SyncRepositoryObjectID, RelatedSyncID))
GO
-- The set itself and the sets related to it: the synchronizer filters on this list alone.
CREATE PROCEDURE spGetRelatedSyncListForSyncPackage @SyncId bigint AS
    SELECT ID AS syncId, Name AS SyncName FROM SyncRepositoryObjects WHERE ID = @SyncId
    UNION
    SELECT s.ID, s.Name FROM SyncRepositoryRelatedSyncs r JOIN SyncRepositoryObjects s ON s.ID = r.RelatedSyncID
    WHERE r.SyncRepositoryObjectID = @SyncId
GO
INSERT INTO SyncRepositoryObjects (ID, Name) VALUES (801, 'Desktop Sync')
INSERT INTO SyncRepositoryObjects (ID, Name) VALUES (802, 'Boot Sync')
INSERT INTO SyncRepositoryObjectFiles (ID, SyncRepositoryObjectID, ObjectID, IsDownloadable) VALUES (1, 801, 811, 'true')
INSERT INTO SyncRepositoryObjectFiles (ID, SyncRepositoryObjectID, ObjectID, IsDownloadable) VALUES (2, 801, 812, 'false')
INSERT INTO SyncRepositoryObjectFiles (ID, SyncRepositoryObjectID, ObjectID, IsDownloadable) VALUES (3, 802, 813, 'true')
INSERT INTO SyncRepositoryRelatedSyncs (SyncRepositoryObjectID, RelatedSyncID) VALUES (801, 802)
GO

-- examples ----------------------------------------------------------------------------------------
-- The countries that examples/ZalleviaExample looks up through 010's CountryMetadataSingleton, which
-- reads every column of vwCountries (ID is the key; ZalleviaCountryID, ISOCode, CountryName and
-- TelephoneCode are searched; Country, DefaultCultureID and DefaultCulture are returned).
CREATE TABLE Countries (
    ID bigint NOT NULL PRIMARY KEY,
    ZalleviaCountryID bigint NOT NULL,
    ISOCode nvarchar(2) NOT NULL,
    CountryName nvarchar(100) NOT NULL,
    Country nvarchar(100) NOT NULL,
    TelephoneCode nvarchar(10) NOT NULL,
    DefaultCultureID bigint NOT NULL,
    DefaultCulture nvarchar(20) NOT NULL)
GO
CREATE VIEW vwCountries AS
    SELECT ID, ZalleviaCountryID, ISOCode, CountryName, Country, TelephoneCode, DefaultCultureID, DefaultCulture FROM Countries
GO
INSERT INTO Countries VALUES (64, 64, 'NZ', 'New Zealand', 'New Zealand', '64', 1, 'en-NZ')
INSERT INTO Countries VALUES (33, 33, 'FR', 'France', 'France', '33', 2, 'fr-FR')
INSERT INTO Countries VALUES (49, 49, 'DE', 'Germany', 'Germany', '49', 3, 'de-DE')
GO

-- 010 BusinessLogic -----------------------------------------------------------------------------
-- The culture strings that CultureUtility reads through spGetCultureStringMetadata, whose four
-- result sets MetadataLoader keys and relates: the strings, their locals, each string with its
-- category, and the categories. Culture 1 is the built-in culture, whose text is the base string.
CREATE TABLE Cultures (
    ID bigint NOT NULL PRIMARY KEY,
    Culture nvarchar(20) NOT NULL)
GO
CREATE TABLE CultureStringCategories (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL)
GO
CREATE TABLE CultureStrings (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(150) NOT NULL,
    BaseString nvarchar(1000) NOT NULL,
    CategoryID bigint NOT NULL REFERENCES CultureStringCategories (ID),
    Description nvarchar(255) NOT NULL DEFAULT '')
GO
CREATE TABLE CultureStringLocals (
    ID bigint NOT NULL PRIMARY KEY,
    CultureStringID bigint NOT NULL REFERENCES CultureStrings (ID),
    CultureID bigint NOT NULL REFERENCES Cultures (ID),
    Sequence int NOT NULL DEFAULT 1,
    LocalString nvarchar(1000) NOT NULL)
GO
CREATE PROCEDURE spGetCultureStringMetadata AS
BEGIN
    SELECT s.ID AS CultureStringID, s.ID, s.Name, s.BaseString, s.CategoryID, c.Name AS Category, s.Description
    FROM CultureStrings s JOIN CultureStringCategories c ON c.ID = s.CategoryID
    SELECT l.CultureStringID, l.CultureID, l.Sequence, u.Culture AS CulturesID_Culture, l.LocalString
    FROM CultureStringLocals l JOIN Cultures u ON u.ID = l.CultureID
    SELECT s.ID, c.Name AS Category, s.CategoryID, s.ID AS CultureStringID
    FROM CultureStrings s JOIN CultureStringCategories c ON c.ID = s.CategoryID
    SELECT ID, Name FROM CultureStringCategories
END
GO
INSERT INTO Cultures VALUES (1, 'en-NZ')
INSERT INTO Cultures VALUES (2, 'fr-FR')
INSERT INTO Cultures VALUES (3, 'de-DE')
INSERT INTO CultureStringCategories VALUES (1, 'Buttons')
INSERT INTO CultureStringCategories VALUES (2, 'Menus')
INSERT INTO CultureStrings (ID, Name, BaseString, CategoryID) VALUES (1, 'Button.Cancel', 'Cancel', 1)
INSERT INTO CultureStrings (ID, Name, BaseString, CategoryID) VALUES (2, 'Menu.File', 'File', 2)
INSERT INTO CultureStrings (ID, Name, BaseString, CategoryID) VALUES (3, 'Button.Close', 'Close', 1)
INSERT INTO CultureStringLocals (ID, CultureStringID, CultureID, LocalString) VALUES (1, 1, 2, 'Annuler')
INSERT INTO CultureStringLocals (ID, CultureStringID, CultureID, LocalString) VALUES (2, 1, 3, 'Abbrechen')
INSERT INTO CultureStringLocals (ID, CultureStringID, CultureID, LocalString) VALUES (3, 2, 2, 'Fichier')
INSERT INTO CultureStringLocals (ID, CultureStringID, CultureID, LocalString) VALUES (4, 3, 2, 'Fermer')
GO
-- The entities that extend another, per entities database (ExtenderEntityMetaDataCache): two
-- extenders of Applications (1), and GE Order Notes (22), which extends GE Orders (21).
CREATE TABLE ExtenderEntities (
    ZalleviaEntityID bigint NOT NULL,
    ZalleviaExtenderEntityID bigint NOT NULL,
    ZalleviaExtenderEntityName nvarchar(100) NOT NULL,
    ZalleviaEntityDisplayName nvarchar(100) NOT NULL,
    ZalleviaEntityDisplayNameCultureStringID bigint NULL,
    ZalleviaExtenderEntityType int NOT NULL DEFAULT 0,
    FilterRuleID bigint NULL,
    ZalleviaExtenderEntityDatabase nvarchar(128) NOT NULL,
    PRIMARY KEY (ZalleviaEntityID, ZalleviaExtenderEntityID))
GO
CREATE VIEW vwExtenderEntityMetadata AS
    SELECT * FROM ExtenderEntities
GO
INSERT INTO ExtenderEntities VALUES (21, 22, 'GE Order Notes', 'Order notes', NULL, 1, NULL, 'ZalleviaEntities')
INSERT INTO ExtenderEntities VALUES (1, 31, 'Application Owners', 'Owners', NULL, 0, NULL, 'ZalleviaEntities')
INSERT INTO ExtenderEntities VALUES (1, 32, 'Application Notes', 'Notes', NULL, 1, 5, 'ZalleviaEntities')
GO
