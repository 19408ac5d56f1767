IF NOT EXISTS (SELECT * FROM sys.extended_properties WHERE class=0 AND name='Version') EXEC sp_addextendedproperty 'Version', '0.0.0'
GO
CREATE TABLE Sites(
  SiteID smallint NOT NULL PRIMARY KEY,
  SiteName varchar(50) NOT NULL,
  Password varchar(50) NOT NULL,
  Active bit NOT NULL DEFAULT 1)
GO
