-- The tables and columns that the page, its report and search pages and the stand-ins read.
CREATE TABLE IF NOT EXISTS shops (
  ShopID INT NOT NULL PRIMARY KEY,
  ShopName VARCHAR(100) NOT NULL DEFAULT '',
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS materialgroup (
  MaterialGroupID INT NOT NULL PRIMARY KEY,
  MaterialGroupName VARCHAR(100) NOT NULL DEFAULT '',
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS materialdept (
  MaterialDeptID INT NOT NULL PRIMARY KEY,
  MaterialGroupID INT NOT NULL,
  MaterialDeptName VARCHAR(100) NOT NULL DEFAULT '',
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialDeptID INT NOT NULL,
  MaterialCode VARCHAR(50) NOT NULL DEFAULT '',
  MaterialName VARCHAR(200) NOT NULL DEFAULT '',
  MaterialBarCode VARCHAR(50) NULL,
  UnitSmallID INT NOT NULL DEFAULT 0,
  IsPrefinish TINYINT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentMonth INT NOT NULL DEFAULT 0,
  DocumentYear INT NOT NULL DEFAULT 0,
  DocumentNumber VARCHAR(30) NOT NULL DEFAULT '',
  ExtraText1 VARCHAR(20) NULL,
  PRIMARY KEY (DocumentID, ShopID)
);
CREATE TABLE IF NOT EXISTS docdetail (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductAmount DECIMAL(18,4) NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS documenttemplate (
  TemplateID INT NOT NULL,
  ShopID INT NOT NULL,
  PRIMARY KEY (TemplateID, ShopID)
);
CREATE TABLE IF NOT EXISTS products (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductCode VARCHAR(50) NOT NULL DEFAULT '',
  ProductName1 VARCHAR(200) NULL,
  ProductName2 VARCHAR(200) NULL,
  ProductBarCode VARCHAR(50) NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS productprice (
  ProductID INT NOT NULL,
  SaleMode INT NOT NULL DEFAULT 1,
  ProductPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (ProductID, SaleMode)
);
CREATE TABLE IF NOT EXISTS barcodesupplierinfo (
  BarcodeSupplierID INT NOT NULL PRIMARY KEY,
  SupplierName VARCHAR(200) NULL,
  SupplierInfo VARCHAR(255) NULL
);
CREATE TABLE IF NOT EXISTS companyprofile (
  CompanyID INT NOT NULL PRIMARY KEY,
  CompanyName VARCHAR(200) NULL,
  CompanyAddress1 VARCHAR(255) NULL,
  CompanyAddress2 VARCHAR(255) NULL,
  CompanyCity VARCHAR(100) NULL,
  CompanyZipcode VARCHAR(10) NULL
);
CREATE TABLE IF NOT EXISTS barcodedetail (
  MaterialID INT NOT NULL,
  ProductID INT NOT NULL,
  ProductSupplierID INT NULL,
  CompanyID INT NULL,
  BarcodeProductType INT NULL,
  BarcodeProductTypeName VARCHAR(100) NULL,
  ProductTypeText VARCHAR(255) NULL,
  BarcodeAmount VARCHAR(50) NULL,
  BarcodeUnit VARCHAR(50) NULL,
  BarcodeReferenceNumber VARCHAR(50) NULL
);
