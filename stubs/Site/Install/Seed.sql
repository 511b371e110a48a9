-- The DNN stand-in's seed data: one portal, its roles, the seeded users (see README) and the home page.
SET SESSION sql_mode = CONCAT(@@sql_mode, ',NO_AUTO_VALUE_ON_ZERO')
GO
INSERT INTO {databaseOwner}{objectQualifier}HostSettings (SettingName, SettingValue) VALUES ('GUID', '{HostGuid}'), ('FileExtensions', 'jpg,jpeg,jpe,gif,bmp,png,txt,pdf,doc,docx,xls,xlsx,zip,xml,css,htm,html')
GO
INSERT INTO {databaseOwner}{objectQualifier}Roles (RoleID, PortalID, RoleName, Description) VALUES
  (0, 0, 'Administrators', 'Portal administrators'),
  (1, 0, 'Registered Users', 'Registered users'),
  (2, 0, 'Subscribers', 'Subscribers')
GO
INSERT INTO {databaseOwner}{objectQualifier}Users (UserID, PortalID, Username, Password, FirstName, LastName, DisplayName, Email, IsSuperUser) VALUES
  (1, 0, 'host', 'host', 'Host', 'Account', 'Host Account', 'host@localhost', 1),
  (2, 0, 'admin', 'admin', 'Admin', 'Account', 'Admin Account', 'admin@localhost', 0),
  (3, 0, 'user', 'user', 'Test', 'User', 'Test User', 'user@localhost', 0),
  (4, 0, 'guest', 'guest', 'Guest', 'Member', 'Guest Member', 'guest@localhost', 0)
GO
INSERT INTO {databaseOwner}{objectQualifier}UserRoles (UserID, RoleID) VALUES (2, 0), (2, 1), (3, 1), (3, 2), (4, 1)
GO
INSERT INTO {databaseOwner}{objectQualifier}Portals (PortalID, PortalName, GUID, HomeDirectory, AdministratorId, AdministratorRoleId, RegisteredRoleId)
  VALUES (0, 'My Website', '{PortalGuid}', 'Portals/0', 2, 0, 1)
GO
INSERT INTO {databaseOwner}{objectQualifier}Tabs (PortalID, TabName, TabOrder) VALUES (0, 'Home', 0)
GO
INSERT INTO {databaseOwner}{objectQualifier}Permission (PermissionCode, ModuleDefID, PermissionKey, PermissionName) VALUES
  ('SYSTEM_MODULE_DEFINITION', -1, 'VIEW', 'View'),
  ('SYSTEM_MODULE_DEFINITION', -1, 'EDIT', 'Edit'),
  ('SYSTEM_TAB', -1, 'VIEW', 'View Tab'),
  ('SYSTEM_TAB', -1, 'EDIT', 'Edit Tab'),
  ('SYSTEM_FOLDER', -1, 'READ', 'View Folder'),
  ('SYSTEM_FOLDER', -1, 'WRITE', 'Write to Folder')
GO
INSERT INTO {databaseOwner}{objectQualifier}HostSettings (SettingName, SettingValue) VALUES ('SMTPServer', 'localhost'), ('SMTPAuthentication', '0')
GO
