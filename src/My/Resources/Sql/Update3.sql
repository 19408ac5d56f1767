CREATE TABLE Resources(
  AppCode varchar(30) NOT NULL,
  ResCode varchar(50) NOT NULL,
  LngCode varchar(3) NOT NULL,
  ResValue nvarchar(250) NOT NULL,
  PRIMARY KEY (AppCode, ResCode, LngCode))
GO
CREATE TABLE Languages(
  AppCode varchar(30) NOT NULL,
  LngCode varchar(3) NOT NULL,
  Enabled bit NOT NULL DEFAULT 1,
  IsDefault bit NOT NULL DEFAULT 0,
  PRIMARY KEY (AppCode, LngCode))
GO
CREATE TABLE Databases(
  ApplicationCode varchar(3) NOT NULL,
  DatabaseName varchar(50) NOT NULL,
  PRIMARY KEY (ApplicationCode, DatabaseName))
GO
CREATE TABLE DatabaseFiles(
  SiteID smallint NOT NULL,
  DatabaseName varchar(50) NOT NULL,
  Suffix varchar(3) NOT NULL,
  Description nvarchar(250) NOT NULL DEFAULT '',
  Alias varchar(60) NULL,
  Version varchar(20) NOT NULL DEFAULT '0.0.0',
  IsReplicationTarget bit NOT NULL DEFAULT 1,
  IsReplicationSource bit NOT NULL DEFAULT 1,
  ForceInsertMode bit NOT NULL DEFAULT 0,
  FileName AS (ISNULL(Alias, DatabaseName + CASE Suffix WHEN '0' THEN '' ELSE '_' + Suffix END)),
  PRIMARY KEY (DatabaseName, Suffix))
GO
CREATE PROCEDURE spGetDatabasesData @SiteID smallint AS
EXEC sp_MSforeachdb 'UPDATE DatabaseFiles SET ForceInsertMode=ISNULL((SELECT CONVERT(bit, value) FROM [?].sys.extended_properties WHERE class=0 AND name=''ForceInsertMode''), 0) WHERE FileName=''?'''
SELECT F.FileName Id, F.DatabaseName, F.FileName, F.Description, F.Version,
  ISNULL(D.compatibility_level, 0) CompatibilityLevel, ISNULL(D.collation_name, '') Collation,
  ISNULL((SELECT SUM(M.size) FROM sys.master_files M WHERE M.database_id=D.database_id AND M.type=0), 0) * 8 / 1024 DataSize,
  ISNULL((SELECT SUM(M.size) FROM sys.master_files M WHERE M.database_id=D.database_id AND M.type=1), 0) * 8 / 1024 LogSize,
  F.SiteID, F.IsReplicationTarget, F.IsReplicationSource,
  CASE WHEN D.name IS NULL THEN 0 ELSE 1 END [Exists], F.ForceInsertMode
FROM DatabaseFiles F LEFT OUTER JOIN sys.databases D ON D.name=F.FileName
WHERE F.SiteID=@SiteID
ORDER BY F.DatabaseName, F.FileName
GO
