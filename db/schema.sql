-- Schema of the transfer-out document page (MariaDB / MySQL)
CREATE TABLE productlevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE staffrole (
  StaffRoleID INT NOT NULL PRIMARY KEY,
  StaffRoleName VARCHAR(50) NOT NULL,
  CanCreateDocument TINYINT NOT NULL DEFAULT 0,
  CanApproveDocument TINYINT NOT NULL DEFAULT 0,
  CanCancelDocument TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(50) NOT NULL,
  StaffLastName VARCHAR(50) NOT NULL
);

-- the inventories a role works in, for each document type
CREATE TABLE staffroleinventory (
  StaffRoleID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  InventoryID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, DocumentTypeID, InventoryID)
);

-- MovementInStock: 1 adds to the document's inventory, -1 takes from it, 0 moves nothing
CREATE TABLE documenttype (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  DocumentTypeHeader VARCHAR(10) NOT NULL,
  MovementInStock INT NOT NULL DEFAULT 0
);

CREATE TABLE documentstatus (
  DocumentStatus INT NOT NULL,
  LangID INT NOT NULL,
  DocumentStatusName VARCHAR(50) NOT NULL,
  PRIMARY KEY (DocumentStatus, LangID)
);

CREATE TABLE document (
  DocumentID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentNumber INT NOT NULL,
  DocumentDate DATE NOT NULL,
  DueDate DATE NULL,
  InventoryID INT NOT NULL,
  ToInventoryID INT NOT NULL DEFAULT 0,
  InvoiceRef VARCHAR(50) NOT NULL DEFAULT '',
  DocumentNote VARCHAR(255) NOT NULL DEFAULT '',
  DocumentStatus INT NOT NULL DEFAULT 0,
  RefDocumentID INT NOT NULL DEFAULT 0,
  RefDocumentShopID INT NOT NULL DEFAULT 0,
  InsertStaffID INT NOT NULL DEFAULT 0,
  InsertDate DATETIME NULL,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  UpdateDate DATETIME NULL,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  ApproveDate DATETIME NULL,
  CancelStaffID INT NOT NULL DEFAULT 0,
  CancelDate DATETIME NULL
);

CREATE TABLE docdetail (
  DocDetailID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL
);

CREATE TABLE material (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(30) NOT NULL UNIQUE,
  MaterialName VARCHAR(100) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE unitlarge (
  UnitLargeID INT NOT NULL PRIMARY KEY,
  UnitLargeName VARCHAR(50) NOT NULL
);

-- one unit of a material holds UnitSmallRatio / UnitLargeRatio of its smallest unit
CREATE TABLE materialunit (
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL DEFAULT 1,
  UnitSmallRatio DECIMAL(18,4) NOT NULL DEFAULT 1,
  DefaultPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  IsDefault TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (MaterialID, UnitLargeID)
);

CREATE TABLE department (
  departmentcode VARCHAR(20) NOT NULL PRIMARY KEY,
  departmentname VARCHAR(100) NOT NULL,
  deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE property (
  AllowTranferWhenNoMaterialInStock INT NOT NULL DEFAULT 0,
  PrintDefaultCystalOrPrintOtherCystal INT NOT NULL DEFAULT 1,
  MaterialQtyFormat VARCHAR(20) NOT NULL DEFAULT '#,##0.00',
  CurrencyFormat VARCHAR(20) NOT NULL DEFAULT '#,##0.00'
);

-- which document a staff has open, for each document type
CREATE TABLE currentstaffaccessdocument (
  StaffID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  PRIMARY KEY (StaffID, DocumentTypeID)
);
