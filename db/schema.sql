-- Tables, document types, statuses and settings of the inventory database (MariaDB).
SET NAMES utf8mb4;

CREATE TABLE setting (
  SettingName VARCHAR(50) NOT NULL PRIMARY KEY,
  SettingValue VARCHAR(100) NOT NULL
);

CREATE TABLE staffrole (
  StaffRoleID INT NOT NULL PRIMARY KEY,
  StaffRoleName VARCHAR(50) NOT NULL,
  CanPODocument TINYINT NOT NULL DEFAULT 0,
  CanApproveDocument TINYINT NOT NULL DEFAULT 0,
  CanCancelDocument TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(50) NOT NULL,
  StaffLastName VARCHAR(50) NOT NULL
);

CREATE TABLE shop (
  ShopID INT NOT NULL PRIMARY KEY,
  ShopName VARCHAR(100) NOT NULL
);

-- The inventories that a staff role may use.
CREATE TABLE staffroleinventory (
  StaffRoleID INT NOT NULL,
  ShopID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, ShopID)
);

CREATE TABLE vendorgroup (
  VendorGroupID INT NOT NULL PRIMARY KEY,
  ShopID INT NOT NULL,
  VendorGroupName VARCHAR(100) NOT NULL
);

CREATE TABLE vendors (
  VendorID INT NOT NULL PRIMARY KEY,
  VendorGroupID INT NOT NULL,
  ShopID INT NOT NULL,
  VendorName VARCHAR(100) NOT NULL
);

-- MaterialTaxType: 0 no VAT, 1 VAT excluded, 2 VAT included.
CREATE TABLE materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(30) NOT NULL UNIQUE,
  MaterialName VARCHAR(100) NOT NULL,
  MaterialTaxType INT NOT NULL DEFAULT 1
);

-- UnitSmallAmount: how many of the material's smallest unit one of this unit holds.
CREATE TABLE materialunit (
  UnitID INT NOT NULL PRIMARY KEY,
  MaterialID INT NOT NULL,
  UnitName VARCHAR(50) NOT NULL,
  UnitSmallAmount DECIMAL(18,4) NOT NULL DEFAULT 1,
  DefaultPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  IsDefault TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE documenttype (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  NewDocumentOnlyFromTemplate TINYINT NOT NULL DEFAULT 0,
  CanEditDocDetailOnlyAmount TINYINT NOT NULL DEFAULT 0,
  IsUseCompareForm TINYINT NOT NULL DEFAULT 0,
  CanReceiveAmountUpToPercent INT NOT NULL DEFAULT 0
);

CREATE TABLE documentstatus (
  DocumentStatus INT NOT NULL,
  LangID INT NOT NULL,
  StatusName VARCHAR(50) NOT NULL,
  PRIMARY KEY (DocumentStatus, LangID)
);

-- RefDocumentID/RefShopID: the purchase order that a receive document is made from.
CREATE TABLE document (
  DocumentID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentNumber INT NOT NULL,
  DocumentDate DATE NOT NULL,
  DocumentRefNumber VARCHAR(50) NOT NULL DEFAULT '',
  DocumentNote VARCHAR(255) NOT NULL DEFAULT '',
  DocumentStatus INT NOT NULL,
  VendorGroupID INT NOT NULL DEFAULT 0,
  VendorID INT NOT NULL DEFAULT 0,
  RefDocumentID INT NOT NULL DEFAULT 0,
  RefShopID INT NOT NULL DEFAULT 0,
  InsertStaffID INT NOT NULL DEFAULT 0,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  CancelStaffID INT NOT NULL DEFAULT 0
);

-- RefDocDetailID: the purchase order line that a receive line answers.
CREATE TABLE docdetail (
  DocDetailID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  UnitID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  PricePerUnit DECIMAL(18,4) NOT NULL,
  DiscountAmount DECIMAL(18,4) NOT NULL DEFAULT 0,
  DiscountPercent DECIMAL(18,4) NOT NULL DEFAULT 0,
  MaterialDiscount DECIMAL(18,4) NOT NULL DEFAULT 0,
  MaterialNetPrice DECIMAL(18,4) NOT NULL DEFAULT 0,
  MaterialVAT DECIMAL(18,4) NOT NULL DEFAULT 0,
  MaterialVATType INT NOT NULL DEFAULT 0,
  RefDocDetailID INT NOT NULL DEFAULT 0
);

INSERT INTO setting (SettingName, SettingValue) VALUES
  ('VATRate', '7'),
  ('MaterialQtyFormat', '#,##0.00'),
  ('CurrencyFormat', '#,##0.00'),
  ('CanEditMultipleDocDetail', '1'),
  ('AuthorizeWindowWhenApproveDocument', '0');

INSERT INTO documenttype (DocumentTypeID, DocumentTypeName, NewDocumentOnlyFromTemplate, CanEditDocDetailOnlyAmount, IsUseCompareForm, CanReceiveAmountUpToPercent) VALUES
  (1, 'Purchase Order', 0, 0, 0, 0),
  (2, 'Receive from PO', 0, 0, 0, 10);

INSERT INTO documentstatus (DocumentStatus, LangID, StatusName) VALUES
  (0, 1, 'New'),
  (1, 1, 'Draft'),
  (2, 1, 'Approved'),
  (3, 1, 'Partly Received'),
  (4, 1, 'Received'),
  (99, 1, 'Cancelled');
