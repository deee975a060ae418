-- The tables the transfer-with-cost page reads and writes.
CREATE TABLE property (
  AllowTranferWhenNoMaterialInStock INT NOT NULL,
  VATPercent DECIMAL(5,2) NOT NULL,
  CurrencyDigits INT NOT NULL,
  QtyDigits INT NOT NULL,
  PrintDefaultCystalOrPrintOtherCystal INT NOT NULL,
  AuthorizeWindowWhenApproveDocument INT NOT NULL,
  CanEditMultipleDocDetail INT NOT NULL
);
CREATE TABLE documenttype (
  DocumentTypeID INT PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  DocumentTypeHeader VARCHAR(10) NOT NULL,
  NewDocumentOnlyFromTemplate INT NOT NULL DEFAULT 0,
  CanEditDocDetailOnlyAmount INT NOT NULL DEFAULT 0,
  IsUseCompareForm INT NOT NULL DEFAULT 0,
  CanReceiveAmountUpToPercent DECIMAL(10,2) NOT NULL DEFAULT 0
);
CREATE TABLE inventory (
  InventoryID INT PRIMARY KEY,
  InventoryName VARCHAR(100) NOT NULL
);
CREATE TABLE staffrole (
  StaffRoleID INT PRIMARY KEY,
  StaffRoleName VARCHAR(100) NOT NULL,
  CanCreateDocument INT NOT NULL,
  CanApproveDocument INT NOT NULL,
  CanCancelDocument INT NOT NULL
);
CREATE TABLE staffroleinventory (
  StaffRoleID INT NOT NULL,
  InventoryID INT NOT NULL,
  PRIMARY KEY (StaffRoleID, InventoryID)
);
CREATE TABLE staffs (
  StaffID INT PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
);
CREATE TABLE materials (
  MaterialID INT PRIMARY KEY,
  MaterialCode VARCHAR(30) NOT NULL UNIQUE,
  MaterialName VARCHAR(200) NOT NULL,
  MaterialTaxType INT NOT NULL,
  AddAmount DECIMAL(18,4) NOT NULL,
  AddUnitLargeID INT NOT NULL DEFAULT 0
);
-- One large unit holds UnitSmallRatio / UnitLargeRatio small units.
CREATE TABLE materialunit (
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  UnitLargeName VARCHAR(50) NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL,
  UnitSmallRatio DECIMAL(18,4) NOT NULL,
  DefaultPrice DECIMAL(18,4) NOT NULL,
  IsDefault INT NOT NULL,
  PRIMARY KEY (MaterialID, UnitLargeID)
);
-- Stock on hand, in small units.
CREATE TABLE stock (
  InventoryID INT NOT NULL,
  MaterialID INT NOT NULL,
  Qty DECIMAL(18,4) NOT NULL,
  PRIMARY KEY (InventoryID, MaterialID)
);
CREATE TABLE document (
  DocumentID INT AUTO_INCREMENT PRIMARY KEY,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentStatus INT NOT NULL,
  DocumentNumber VARCHAR(30) NOT NULL,
  DocumentDate DATE NOT NULL,
  DueDate DATE NULL,
  InventoryID INT NOT NULL,
  ToInventoryID INT NOT NULL,
  DocumentNote VARCHAR(500) NOT NULL DEFAULT '',
  InvoiceRef VARCHAR(100) NOT NULL DEFAULT '',
  DocumentRefID INT NOT NULL DEFAULT 0,
  DocumentRefStatus INT NOT NULL DEFAULT 0,
  InsertStaffID INT NOT NULL DEFAULT 0,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  CancelStaffID INT NOT NULL DEFAULT 0
);
CREATE TABLE docdetail (
  DocDetailID INT AUTO_INCREMENT PRIMARY KEY,
  DocumentID INT NOT NULL,
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  PricePerUnit DECIMAL(18,4) NOT NULL,
  DiscountAmount DECIMAL(18,4) NOT NULL,
  DiscountPercent DECIMAL(18,4) NOT NULL,
  MaterialDiscount DECIMAL(18,4) NOT NULL,
  MaterialNetPrice DECIMAL(18,4) NOT NULL,
  MaterialVAT DECIMAL(18,4) NOT NULL,
  MaterialVATType INT NOT NULL,
  ExtraText1 VARCHAR(500) NOT NULL DEFAULT ''
);
CREATE TABLE template (
  TemplateID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  TemplateName VARCHAR(100) NOT NULL,
  PRIMARY KEY (TemplateID, ShopID)
);
CREATE TABLE templatedetail (
  TemplateDetailID INT AUTO_INCREMENT PRIMARY KEY,
  TemplateID INT NOT NULL,
  ShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  UnitLargeID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL
);
