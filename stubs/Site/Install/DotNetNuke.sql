-- The DNN stand-in's own tables (MariaDB), made on every start when missing.
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Portals (
  PortalID INT NOT NULL PRIMARY KEY,
  PortalName NVARCHAR(128) NOT NULL,
  GUID CHAR(36) NOT NULL,
  HomeDirectory NVARCHAR(100) NOT NULL,
  AdministratorId INT NULL,
  AdministratorRoleId INT NULL,
  RegisteredRoleId INT NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}HostSettings (
  SettingName NVARCHAR(50) NOT NULL PRIMARY KEY,
  SettingValue NVARCHAR(256) NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Users (
  UserID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PortalID INT NOT NULL DEFAULT 0,
  Username NVARCHAR(100) NOT NULL UNIQUE,
  Password NVARCHAR(128) NOT NULL,
  FirstName NVARCHAR(50) NULL,
  LastName NVARCHAR(50) NULL,
  DisplayName NVARCHAR(128) NULL,
  Email NVARCHAR(256) NULL,
  IsSuperUser BOOLEAN NOT NULL DEFAULT 0
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Roles (
  RoleID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PortalID INT NOT NULL,
  RoleName NVARCHAR(50) NOT NULL,
  Description NVARCHAR(1000) NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}UserRoles (
  UserID INT NOT NULL,
  RoleID INT NOT NULL,
  PRIMARY KEY (UserID, RoleID)
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Tabs (
  TabID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PortalID INT NOT NULL,
  TabName NVARCHAR(200) NOT NULL,
  Title NVARCHAR(200) NULL,
  TabOrder INT NOT NULL DEFAULT 0,
  IsVisible BOOLEAN NOT NULL DEFAULT 1,
  IsDeleted BOOLEAN NOT NULL DEFAULT 0,
  SkinSrc NVARCHAR(200) NULL,
  ContainerSrc NVARCHAR(200) NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}DesktopModules (
  DesktopModuleID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ModuleName NVARCHAR(128) NOT NULL UNIQUE,
  FolderName NVARCHAR(128) NULL,
  FriendlyName NVARCHAR(128) NULL,
  Description NVARCHAR(2000) NULL,
  Version NVARCHAR(8) NULL,
  BusinessControllerClass NVARCHAR(200) NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}ModuleDefinitions (
  ModuleDefID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DesktopModuleID INT NOT NULL,
  FriendlyName NVARCHAR(128) NOT NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}ModuleControls (
  ModuleControlID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ModuleDefID INT NULL,
  ControlKey NVARCHAR(50) NULL,
  ControlTitle NVARCHAR(50) NULL,
  ControlSrc NVARCHAR(256) NOT NULL,
  ControlType INT NOT NULL,
  IconFile NVARCHAR(100) NULL,
  HelpURL NVARCHAR(200) NULL,
  SupportsPartialRendering BOOLEAN NOT NULL DEFAULT 0
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Modules (
  ModuleID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ModuleDefID INT NOT NULL,
  PortalID INT NOT NULL,
  AllTabs BOOLEAN NOT NULL DEFAULT 0,
  IsDeleted BOOLEAN NOT NULL DEFAULT 0
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}TabModules (
  TabModuleID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TabID INT NOT NULL,
  ModuleID INT NOT NULL,
  ModuleTitle NVARCHAR(256) NULL,
  PaneName NVARCHAR(50) NOT NULL,
  ModuleOrder INT NOT NULL,
  ContainerSrc NVARCHAR(200) NULL,
  IsDeleted BOOLEAN NOT NULL DEFAULT 0
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}ModuleSettings (
  ModuleID INT NOT NULL,
  SettingName NVARCHAR(50) NOT NULL,
  SettingValue NVARCHAR(2000) NULL,
  PRIMARY KEY (ModuleID, SettingName)
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}TabModuleSettings (
  TabModuleID INT NOT NULL,
  SettingName NVARCHAR(50) NOT NULL,
  SettingValue NVARCHAR(2000) NULL,
  PRIMARY KEY (TabModuleID, SettingName)
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}ModulePermission (
  ModulePermissionID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ModuleID INT NOT NULL,
  PermissionKey NVARCHAR(20) NOT NULL,
  RoleID INT NOT NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Schedule (
  ScheduleID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TypeFullName NVARCHAR(200) NOT NULL,
  TimeLapse INT NOT NULL DEFAULT 1,
  TimeLapseMeasurement NVARCHAR(2) NOT NULL DEFAULT 'd',
  RetryTimeLapse INT NOT NULL DEFAULT 1,
  RetryTimeLapseMeasurement NVARCHAR(2) NOT NULL DEFAULT 'd',
  RetainHistoryNum INT NOT NULL DEFAULT 10,
  AttachToEvent NVARCHAR(50) NOT NULL DEFAULT '',
  CatchUpEnabled BOOLEAN NOT NULL DEFAULT 0,
  Enabled BOOLEAN NOT NULL DEFAULT 1,
  ObjectDependencies NVARCHAR(300) NOT NULL DEFAULT '',
  Servers NVARCHAR(150) NULL,
  FriendlyName NVARCHAR(200) NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}ScheduleHistory (
  ScheduleHistoryID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ScheduleID INT NOT NULL,
  StartDate DATETIME NOT NULL,
  EndDate DATETIME NULL,
  Succeeded BOOLEAN NULL,
  LogNotes LONGTEXT NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}SearchItem (
  SearchItemID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ModuleId INT NOT NULL,
  Title NVARCHAR(200) NOT NULL,
  Description NVARCHAR(2000) NULL,
  Author INT NULL,
  PubDate DATETIME NULL,
  SearchKey NVARCHAR(100) NOT NULL,
  Guid NVARCHAR(200) NULL,
  ImageFileId INT NULL,
  Content LONGTEXT NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}EventLog (
  LogID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  LogTypeKey NVARCHAR(35) NOT NULL,
  LogCreateDate DATETIME NOT NULL,
  LogProperties LONGTEXT NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Permission (
  PermissionID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PermissionCode NVARCHAR(50) NOT NULL,
  ModuleDefID INT NOT NULL,
  PermissionKey NVARCHAR(20) NOT NULL,
  PermissionName NVARCHAR(50) NOT NULL
)
GO
ALTER TABLE {databaseOwner}{objectQualifier}ModulePermission
  ADD COLUMN IF NOT EXISTS PermissionID INT NULL,
  ADD COLUMN IF NOT EXISTS AllowAccess BOOLEAN NOT NULL DEFAULT 1,
  ADD COLUMN IF NOT EXISTS UserID INT NOT NULL DEFAULT -1
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}TabPermission (
  TabPermissionID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TabID INT NOT NULL,
  PermissionID INT NOT NULL,
  AllowAccess BOOLEAN NOT NULL DEFAULT 1,
  RoleID INT NOT NULL DEFAULT -1,
  UserID INT NOT NULL DEFAULT -1
)
GO
ALTER TABLE {databaseOwner}{objectQualifier}Tabs
  ADD COLUMN IF NOT EXISTS ParentId INT NOT NULL DEFAULT -1,
  ADD COLUMN IF NOT EXISTS Description NVARCHAR(500) NULL,
  ADD COLUMN IF NOT EXISTS KeyWords NVARCHAR(500) NULL
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}PortalSettings (
  PortalID INT NOT NULL,
  SettingName NVARCHAR(255) NOT NULL,
  SettingValue LONGTEXT NULL,
  PRIMARY KEY (PortalID, SettingName)
)
GO
ALTER TABLE {databaseOwner}{objectQualifier}ModuleSettings MODIFY SettingName NVARCHAR(255) NOT NULL, MODIFY SettingValue LONGTEXT NULL
GO
ALTER TABLE {databaseOwner}{objectQualifier}TabModuleSettings MODIFY SettingName NVARCHAR(255) NOT NULL, MODIFY SettingValue LONGTEXT NULL
GO
ALTER TABLE {databaseOwner}{objectQualifier}HostSettings MODIFY SettingName NVARCHAR(255) NOT NULL, MODIFY SettingValue LONGTEXT NULL
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}HtmlText (
  ModuleID INT NOT NULL PRIMARY KEY,
  DesktopHtml LONGTEXT NULL,
  DesktopSummary LONGTEXT NULL,
  CreatedByUser INT NULL,
  CreatedDate DATETIME NULL,
  LastModifiedByUser INT NULL,
  LastModifiedOnDate DATETIME NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Folders (
  FolderID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PortalID INT NOT NULL,
  FolderPath NVARCHAR(300) NOT NULL,
  StorageLocation INT NOT NULL DEFAULT 0
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Files (
  FileId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PortalId INT NOT NULL,
  FileName NVARCHAR(100) NOT NULL,
  Extension NVARCHAR(100) NULL,
  FolderID INT NOT NULL,
  Size INT NOT NULL DEFAULT 0,
  Width INT NULL,
  Height INT NULL,
  ContentType NVARCHAR(200) NULL
)
GO
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}FolderPermission (
  FolderPermissionID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  FolderID INT NOT NULL,
  PermissionID INT NOT NULL,
  RoleID INT NOT NULL,
  AllowAccess BOOLEAN NOT NULL DEFAULT 1
)
GO
CREATE PROCEDURE IF NOT EXISTS {databaseOwner}{objectQualifier}GetRolesByUser(p_UserId INT, p_PortalId INT)
  SELECT r.RoleName, r.RoleID FROM {databaseOwner}{objectQualifier}UserRoles ur JOIN {databaseOwner}{objectQualifier}Roles r ON r.RoleID = ur.RoleID
  WHERE ur.UserID = p_UserId AND (r.PortalID = p_PortalId OR p_PortalId = -1)
GO
-- DNN's record of its installed versions; the stand-in records none (it is no DNN release and serves no jQuery of its own)
CREATE TABLE IF NOT EXISTS {databaseOwner}{objectQualifier}Version (
  VersionId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Major INT NOT NULL,
  Minor INT NOT NULL,
  Build INT NOT NULL,
  CreatedDate DATETIME NOT NULL
)
GO
