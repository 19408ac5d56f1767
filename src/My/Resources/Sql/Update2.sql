CREATE TABLE Computers(
  SiteID smallint NOT NULL,
  ComputerName varchar(30) NOT NULL,
  SignedHash varchar(250) NOT NULL,
  Description varchar(250) NOT NULL,
  Enabled bit NOT NULL DEFAULT 1,
  LastLoginName varchar(50) NULL,
  LastLoginTime datetime NULL,
  PRIMARY KEY (SiteID, ComputerName))
GO
CREATE TABLE Licences(
  LicenceID smallint NOT NULL PRIMARY KEY,
  SiteID smallint NOT NULL,
  ExpirationDate datetime NOT NULL)
GO
CREATE TABLE LicenceDetails(
  RowID int NOT NULL PRIMARY KEY,
  LicenceID smallint NOT NULL,
  ApplicationCode varchar(3) NOT NULL,
  ModuleCode varchar(3) NOT NULL,
  ComputersCount int NOT NULL,
  [Limit] int NULL)
GO
CREATE TABLE Instalations(
  SiteID smallint NOT NULL,
  ComputerName varchar(30) NOT NULL,
  ApplicationCode varchar(3) NOT NULL,
  ModuleCode varchar(3) NOT NULL,
  LicenceID smallint NOT NULL,
  Enabled bit NOT NULL DEFAULT 1,
  PRIMARY KEY (SiteID, ComputerName, ApplicationCode, ModuleCode))
GO
CREATE VIEW vwLicenceDetails AS
SELECT L.SiteID, D.LicenceID, D.ApplicationCode, D.ModuleCode, A.ApplicationName, M.ModuleName, D.ComputersCount,
  (SELECT COUNT(*) FROM Instalations I WHERE I.LicenceID=D.LicenceID AND I.ApplicationCode=D.ApplicationCode AND I.ModuleCode=D.ModuleCode) UsedCount,
  L.ExpirationDate, D.[Limit]
FROM LicenceDetails D
  INNER JOIN Licences L ON L.LicenceID=D.LicenceID
  INNER JOIN Applications A ON A.ApplicationCode=D.ApplicationCode
  INNER JOIN Modules M ON M.ApplicationCode=D.ApplicationCode AND M.ModuleCode=D.ModuleCode
GO
CREATE PROCEDURE spInstalations @SiteID smallint, @App varchar(3), @Mod varchar(3) AS
SELECT C.ComputerName,
  (SELECT COUNT(*) FROM Instalations I WHERE I.SiteID=C.SiteID AND I.ComputerName=C.ComputerName AND I.ApplicationCode=@App AND I.ModuleCode=@Mod) Installed,
  C.Description
FROM Computers C WHERE C.SiteID=@SiteID ORDER BY C.ComputerName
GO
CREATE PROCEDURE spAuthorizations @SiteId smallint, @App varchar(3), @Mod varchar(3), @Rol varchar(3) AS
SELECT U.DisplayName,
  (SELECT COUNT(*) FROM Authorizations A WHERE A.SiteID=U.SiteID AND A.LoginName=U.LoginName AND A.ApplicationCode=@App AND A.ModuleCode=@Mod AND A.RoleCode=@Rol) Authorized,
  U.SiteID, U.LoginName
FROM Users U WHERE U.SiteID=@SiteId ORDER BY U.LoginName
GO
