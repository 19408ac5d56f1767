IF NOT EXISTS (SELECT * FROM sys.extended_properties WHERE class=0 AND name='Version') EXEC sp_addextendedproperty 'Version', '0.0.0'
GO
CREATE TABLE Users(
  SiteID smallint NOT NULL,
  LoginName varchar(15) NOT NULL,
  DisplayName varchar(50) NOT NULL,
  Password varchar(32) NOT NULL,
  Enabled bit NOT NULL DEFAULT 1,
  EnableDesignMode bit NOT NULL DEFAULT 0,
  PRIMARY KEY (SiteID, LoginName))
GO
CREATE TABLE Applications(
  ApplicationCode varchar(3) NOT NULL PRIMARY KEY,
  ApplicationName varchar(50) NOT NULL,
  Description varchar(250) NOT NULL DEFAULT '',
  ApplicationVersion varchar(10) NOT NULL,
  Build int NULL)
GO
CREATE TABLE Modules(
  ApplicationCode varchar(3) NOT NULL,
  ModuleCode varchar(3) NOT NULL,
  ModuleName varchar(50) NOT NULL,
  Description varchar(250) NOT NULL DEFAULT '',
  PRIMARY KEY (ApplicationCode, ModuleCode))
GO
CREATE TABLE Roles(
  ApplicationCode varchar(3) NOT NULL,
  ModuleCode varchar(3) NOT NULL,
  RoleCode varchar(3) NOT NULL,
  RoleName varchar(50) NOT NULL,
  Description varchar(250) NOT NULL DEFAULT '',
  Enabled bit NOT NULL DEFAULT 1,
  PRIMARY KEY (ApplicationCode, ModuleCode, RoleCode))
GO
CREATE TABLE Authorizations(
  SiteID smallint NOT NULL,
  LoginName varchar(15) NOT NULL,
  ApplicationCode varchar(3) NOT NULL,
  ModuleCode varchar(3) NOT NULL,
  RoleCode varchar(3) NOT NULL,
  PRIMARY KEY (SiteID, LoginName, ApplicationCode, ModuleCode, RoleCode))
GO
