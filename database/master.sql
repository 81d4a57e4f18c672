-- Logins of the stand-in SQL Server (stubs/SqlServerStandIn): SQL login names and passwords.
CREATE TABLE logins (name nvarchar(128) NOT NULL PRIMARY KEY, password nvarchar(128) NOT NULL);
INSERT INTO logins (name, password) VALUES ('zallevia', 'Zallevia-Test-1');

-- 006 LoginServices ----------------------------------------------------------------------------
-- TorroVo.Login: an active and an inactive Zallevia user (database/ZalleviaUsers.sql), and a
-- login that is no Zallevia user.
INSERT INTO logins (name, password) VALUES ('login_active', 'Login-Test-1');
INSERT INTO logins (name, password) VALUES ('login_inactive', 'Login-Test-2');
INSERT INTO logins (name, password) VALUES ('login_nouser', 'Login-Test-3');
