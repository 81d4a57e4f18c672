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

-- 005 Licensing ---------------------------------------------------------------------------------
-- What LicensingManager.AssignUserLicense and DeactivateUserLicense call in the users database,
-- over the licence tables of database/ZalleviaEntities.sql: the licences open for assignment
-- (active, unexpired, not public, not assigned), and an assignment made, listed and deactivated.
CREATE VIEW vwZalleviaUsersDataASPNet AS
    SELECT l.*, CASE WHEN l.IsActive = 1 AND l.IsPublic = 0 AND l.ExpirationDate > GETDATE() AND NOT EXISTS
               (SELECT 1 FROM ZalleviaEntities.dbo.ZalleviaLicenseUserAssignments a WHERE a.LicenseID = l.ID AND a.IsActive = 1)
           THEN 1 ELSE 0 END AS AvailableForUserLicenseAssignment
    FROM ZalleviaEntities.dbo.ZalleviaLicenses l
GO
CREATE PROCEDURE spZalleviaInsertLicenseUserAssignment @ID bigint OUTPUT, @LicenseID bigint, @LicenseUserID bigint,
    @ActivationDate datetime, @DeactivationDate datetime, @DeactivationReason nvarchar(max) AS
BEGIN
    INSERT INTO ZalleviaEntities.dbo.ZalleviaLicenseUserAssignments (LicenseID, LicenseUserID, IsActive, ActivationDate, DeactivationDate, DeactivationReason)
        VALUES (@LicenseID, @LicenseUserID, 1, @ActivationDate, @DeactivationDate, @DeactivationReason)
    SET @ID = SCOPE_IDENTITY()
END
GO
CREATE PROCEDURE spZalleviaGetLicenseUserAssignmentForUser @LicenseUserID bigint AS
    SELECT ID, LicenseID, LicenseUserID, ActivationDate FROM ZalleviaEntities.dbo.ZalleviaLicenseUserAssignments
    WHERE LicenseUserID = @LicenseUserID AND IsActive = 1
GO
CREATE PROCEDURE spZalleviaDeactivateLicenseUserAssignment @ID bigint, @DeactivationDate datetime AS
    UPDATE ZalleviaEntities.dbo.ZalleviaLicenseUserAssignments SET IsActive = 0, DeactivationDate = @DeactivationDate
    WHERE ID = @ID
GO
