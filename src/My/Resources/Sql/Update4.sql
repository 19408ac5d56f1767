CREATE TABLE Templates(
  ApplicationCode varchar(3) NOT NULL,
  Folder varchar(400) NOT NULL,
  TemplateCode varchar(100) NOT NULL,
  Language varchar(2) NOT NULL,
  Version varchar(20) NOT NULL,
  FileName varchar(100) NOT NULL,
  FileNameUID varchar(50) NOT NULL,
  PRIMARY KEY (ApplicationCode, Folder, FileName))
GO
