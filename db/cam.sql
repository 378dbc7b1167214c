-- The CAM system's tables, as far as CamSapIFace reads and writes them.
CREATE TABLE IF NOT EXISTS Machine (
  Machine VARCHAR(50) NOT NULL,
  DirectoryType TINYINT NULL,
  PepsCall VARCHAR(250) NULL,
  PepsDirectory VARCHAR(150) NULL,
  PepsFileExtension VARCHAR(10) NULL,
  PepsBakFileExtension VARCHAR(10) NULL,
  PepsRefFileExtension VARCHAR(10) NULL,
  PepsRefBakFileExtension VARCHAR(10) NULL,
  NcDirectory VARCHAR(150) NULL,
  NcFileExtension VARCHAR(10) NULL,
  SetFileExtension VARCHAR(10) NULL,
  DatFileExtension VARCHAR(10) NULL,
  NestFileExtension VARCHAR(10) NULL,
  OptNcDirectory VARCHAR(150) NULL,
  OptNcFileExtension VARCHAR(10) NULL,
  DncCall VARCHAR(250) NULL,
  TemplateFile VARCHAR(150) NULL,
  NcExportDirectory VARCHAR(150) NULL,
  NcExportFileExtensions VARCHAR(100) NULL,
  ExportDirectory VARCHAR(150) NULL,
  Machineextra01 INT NULL,
  Machineextra02 INT NULL,
  Machineextra03 VARCHAR(50) NULL,
  Machineextra04 VARCHAR(50) NULL,
  PRIMARY KEY (Machine)
);

CREATE TABLE IF NOT EXISTS Data (
  Filename VARCHAR(255) NOT NULL,
  DataArchive SMALLINT NULL,
  Author VARCHAR(50) NULL,
  CreateDate DATETIME NULL,
  Machine VARCHAR(50) NULL,
  Material VARCHAR(50) NULL,
  MaterialFormat VARCHAR(50) NULL,
  MaterialThickness DOUBLE NULL,
  Name VARCHAR(100) NULL,
  ProgramNumber VARCHAR(255) NULL,
  Released SMALLINT NULL,
  Version SMALLINT NULL,
  DataType SMALLINT NULL,
  Adresstext VARCHAR(255) NULL,
  PartNumber VARCHAR(50) NULL,
  ProjectName VARCHAR(255) NULL,
  ProjectNumber VARCHAR(255) NULL,
  DrawingNumber VARCHAR(50) NULL,
  OrderNumber VARCHAR(255) NULL,
  PRIMARY KEY (Filename)
);

CREATE TABLE IF NOT EXISTS Electrode (
  Filename VARCHAR(255) NOT NULL,
  PRIMARY KEY (Filename)
);

CREATE TABLE IF NOT EXISTS Extra (
  Filename VARCHAR(255) NOT NULL,
  Long01 INT NULL,
  Date01 DATETIME NULL,
  Date02 DATETIME NULL,
  Date03 DATETIME NULL,
  Text01 VARCHAR(50) NULL,
  Text02 VARCHAR(50) NULL,
  Text03 VARCHAR(50) NULL,
  Text04 VARCHAR(50) NULL,
  PRIMARY KEY (Filename)
);

CREATE TABLE IF NOT EXISTS Nest (
  Filename VARCHAR(255) NOT NULL,
  NestStatus SMALLINT NULL,
  NestShtType SMALLINT NULL,
  NestShtCount SMALLINT NULL,
  NestRotation SMALLINT NULL,
  PRIMARY KEY (Filename)
);

CREATE TABLE IF NOT EXISTS NestOrd (
  OrdFilename VARCHAR(255) NOT NULL,
  OrdPrtFilename VARCHAR(255) NOT NULL,
  OrdAsmFilename VARCHAR(255) NULL,
  OrdDataType SMALLINT NULL,
  OrdPrtMaterial VARCHAR(50) NULL,
  OrdPrtPriority SMALLINT NULL,
  OrdPrtCount INT NULL,
  OrdPrtPrgCount INT NULL,
  OrdPrtProCount INT NULL,
  OrdPrtWaste INT NULL,
  PRIMARY KEY (OrdFilename, OrdPrtFilename)
);

-- Written by the CAM system when it nests: one row per program and part, and per order.
CREATE TABLE IF NOT EXISTS NestPrg (
  PrgFilename VARCHAR(255) NOT NULL,
  PrgPrtFilename VARCHAR(255) NOT NULL,
  PrgShtFilename VARCHAR(255) NULL,
  PrgPrtCount INT NULL
);

CREATE TABLE IF NOT EXISTS NestPrgPrt (
  PrgFilename VARCHAR(255) NOT NULL,
  PrgPrtFilename VARCHAR(255) NOT NULL,
  PrgOrdFilename VARCHAR(255) NOT NULL,
  PrgPrtSum INT NULL,
  PrgPrtWaste INT NULL
);

-- One row per file with its machine and nesting status.
CREATE OR REPLACE VIEW NcData AS
  SELECT d.Filename, d.Machine, d.DataType, d.DataArchive, n.NestStatus
  FROM Data d LEFT JOIN Nest n ON n.Filename = d.Filename;
