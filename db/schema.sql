-- The InventoryReportClass database: every table and column that the SQL in src/ reads.
-- Flags (Deleted, IsInv, IsComment, IsAddReduceDoc) are 0/1; text is utf8mb4 so Thai names store.

CREATE TABLE Property (
  YearSetting INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ProductLevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL,
  ProductLevelOrder INT NOT NULL DEFAULT 0,
  DatabaseName VARCHAR(100),
  IpAddress VARCHAR(50),
  IsInv TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE Staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE StaffRoleAccessInventory (
  StaffRoleID INT NOT NULL,
  ProductLevelID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, ProductLevelID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE VendorGroup (
  VendorGroupID INT NOT NULL PRIMARY KEY,
  VendorGroupCode VARCHAR(50) NOT NULL,
  VendorGroupName VARCHAR(100) NOT NULL,
  ShopID INT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE Vendors (
  VendorID INT NOT NULL PRIMARY KEY,
  VendorCode VARCHAR(50) NOT NULL,
  VendorName VARCHAR(100) NOT NULL,
  VendorGroupID INT NOT NULL,
  ShopID INT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE MaterialGroup (
  MaterialGroupID INT NOT NULL PRIMARY KEY,
  MaterialGroupCode VARCHAR(50) NOT NULL,
  MaterialGroupName VARCHAR(100) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE MaterialDept (
  MaterialDeptID INT NOT NULL PRIMARY KEY,
  MaterialDeptCode VARCHAR(50) NOT NULL,
  MaterialDeptName VARCHAR(100) NOT NULL,
  MaterialGroupID INT NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE Materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL,
  MaterialName VARCHAR(100) NOT NULL,
  MaterialDeptID INT NOT NULL,
  UnitName VARCHAR(50),
  LastCost DECIMAL(18, 4) NOT NULL DEFAULT 0,
  AverageCost DECIMAL(18, 4) NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ProductGroup (
  ProductGroupID INT NOT NULL PRIMARY KEY,
  ProductGroupCode VARCHAR(50) NOT NULL,
  ProductGroupName VARCHAR(100) NOT NULL,
  IsComment TINYINT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ProductDept (
  ProductDeptID INT NOT NULL PRIMARY KEY,
  ProductDeptCode VARCHAR(50) NOT NULL,
  ProductDeptName VARCHAR(100) NOT NULL,
  ProductGroupID INT NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE Products (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductCode VARCHAR(50) NOT NULL,
  ProductName VARCHAR(100) NOT NULL,
  ProductName1 VARCHAR(100),
  ProductDeptID INT NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE DocumentType (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  DocumentTypeHeader VARCHAR(10) NOT NULL,
  IsAddReduceDoc TINYINT NOT NULL DEFAULT 0,
  Deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

-- ProductLevelID is the inventory the document belongs to. OtherProductLevelID is the other
-- inventory of a transfer: the one a transfer-out sends to, or the one a transfer-in receives
-- from. A transfer-in points (DocumentIdRef, DocIdRefShopId) at the transfer-out it receives.
CREATE TABLE Document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentDate DATE NOT NULL,
  DocumentMonth INT NOT NULL,
  DocumentYear INT NOT NULL,
  DocumentNumber INT NOT NULL,
  DocumentStatus INT NOT NULL DEFAULT 0,
  ProductLevelID INT NOT NULL,
  OtherProductLevelID INT,
  VendorID INT,
  InvoiceRef VARCHAR(50),
  Remark VARCHAR(255),
  DocumentIdRef INT,
  DocIdRefShopId INT,
  PRIMARY KEY (DocumentID, ShopID)
) DEFAULT CHARSET = utf8mb4;

-- ProductID holds the material of the line.
CREATE TABLE DocDetail (
  DocDetailID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  ProductID INT NOT NULL,
  Qty DECIMAL(18, 4) NOT NULL DEFAULT 0,
  PricePerUnit DECIMAL(18, 4) NOT NULL DEFAULT 0,
  Discount DECIMAL(18, 4) NOT NULL DEFAULT 0,
  VAT DECIMAL(18, 4) NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;
