-- 006 LoginServices ----------------------------------------------------------------------------
-- The Zallevia users that TorroVo.Login checks, in the view that 008 reads as well (vwUsers):
-- UserID is the SQL login (master.sql), ID the Zallevia user ID, IsActive 0 refuses the login.
CREATE TABLE ZalleviaUsers (
    ID bigint NOT NULL PRIMARY KEY,
    UserID nvarchar(128) NOT NULL UNIQUE,
    UserName nvarchar(255) NOT NULL,
    IsActive bit NOT NULL DEFAULT 1)
GO
CREATE VIEW vwUsers AS
    SELECT ID, UserID, UserName, IsActive FROM ZalleviaUsers
GO
INSERT INTO ZalleviaUsers (ID, UserID, UserName, IsActive) VALUES (601, 'login_active', 'Active Login User', 1)
INSERT INTO ZalleviaUsers (ID, UserID, UserName, IsActive) VALUES (602, 'login_inactive', 'Inactive Login User', 0)
GO

-- 008 GalneTia ------------------------------------------------------------------------------------
-- The Sync Repository Objects records that the synchronizer's wizard lists (by name) from the users
-- database: the same records as the entity in database/ZalleviaEntities.sql. The wizard's repository
-- users are the active users of vwUsers above.
CREATE TABLE SyncRepositoryObjects (
    ID bigint NOT NULL PRIMARY KEY,
    Name nvarchar(100) NOT NULL UNIQUE)
GO
CREATE VIEW vwSyncRepositoryObjects AS
    SELECT ID, Name FROM SyncRepositoryObjects
GO
INSERT INTO SyncRepositoryObjects (ID, Name) VALUES (801, 'Desktop Sync')
INSERT INTO SyncRepositoryObjects (ID, Name) VALUES (802, 'Boot Sync')
GO
