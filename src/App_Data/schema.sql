-- The packing page's tables and the reference rows it reads.
CREATE TABLE property (
  PrintDefaultCystalOrPrintOtherCystal INT NOT NULL DEFAULT 0,
  AllowTranferWhenNoMaterialInStock INT NOT NULL DEFAULT 0,
  MaterialAmountDecimal INT NOT NULL DEFAULT 2
);
CREATE TABLE inventory (
  InventoryID INT PRIMARY KEY,
  InventoryName VARCHAR(100) NOT NULL
);
CREATE TABLE staffrole (
  StaffRoleID INT PRIMARY KEY,
  CanPODocument TINYINT NOT NULL DEFAULT 0,
  CanApproveDocument TINYINT NOT NULL DEFAULT 0,
  CanCancelDocument TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE staffs (
  StaffID INT PRIMARY KEY,
  StaffRoleID INT NOT NULL,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
);
CREATE TABLE documenttype (
  DocumentTypeID INT PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  DisplayCurrentStockInMatrix TINYINT NOT NULL DEFAULT 0,
  DocumentDateAsCurrentDateWhenApproveDate TINYINT NOT NULL DEFAULT 0
);
-- Ratios: UnitLargeRatio large units hold UnitSmallRatio small units.
CREATE TABLE materials (
  MaterialID INT PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL,
  MaterialName VARCHAR(200) NOT NULL,
  UnitLargeID INT NOT NULL,
  UnitLargeName VARCHAR(50) NOT NULL,
  UnitLargeRatio DECIMAL(18,4) NOT NULL DEFAULT 1,
  UnitSmallRatio DECIMAL(18,4) NOT NULL DEFAULT 1
);
-- A packing batch; ShopID is the inventory it was made in.
CREATE TABLE documentbatch (
  DocumentBatchID INT AUTO_INCREMENT PRIMARY KEY,
  ShopID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  InventoryID INT NOT NULL,
  BatchNumber VARCHAR(50) NOT NULL DEFAULT '',
  BatchDate DATE NOT NULL,
  BatchDeliveryDate DATE NULL,
  BatchStatus INT NOT NULL,
  BatchNote VARCHAR(500) NOT NULL DEFAULT '',
  InsertStaffID INT NOT NULL DEFAULT 0,
  UpdateStaffID INT NOT NULL DEFAULT 0,
  ApproveStaffID INT NOT NULL DEFAULT 0,
  CancelStaffID INT NOT NULL DEFAULT 0
);
-- A request document of a branch inventory (ShopID), its material lines in the large unit,
-- and the batch it is in.
CREATE TABLE document (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  DocumentNumber VARCHAR(50) NOT NULL,
  DocumentDate DATE NOT NULL,
  DeliveryDate DATE NULL,
  DocumentNote VARCHAR(500) NOT NULL DEFAULT '',
  BatchID INT NULL,
  BatchShopID INT NULL,
  PRIMARY KEY (DocumentID, ShopID)
);
CREATE TABLE docdetail (
  DocumentID INT NOT NULL,
  ShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL
);
-- The matrix cells of a batch, in the large unit.
CREATE TABLE batchdetail (
  BatchID INT NOT NULL,
  BatchShopID INT NOT NULL,
  MaterialID INT NOT NULL,
  InventoryID INT NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  PRIMARY KEY (BatchID, BatchShopID, MaterialID, InventoryID)
);
-- Stock in and out of an inventory, in the small unit.
CREATE TABLE stockmovement (
  InventoryID INT NOT NULL,
  MaterialID INT NOT NULL,
  MovementDate DATE NOT NULL,
  Amount DECIMAL(18,4) NOT NULL,
  BatchID INT NULL,
  BatchShopID INT NULL
);

INSERT INTO property (PrintDefaultCystalOrPrintOtherCystal, AllowTranferWhenNoMaterialInStock, MaterialAmountDecimal) VALUES (1, 0, 2);
INSERT INTO inventory VALUES (1, 'HQ');
INSERT INTO staffrole VALUES (1, 1, 1, 1);
INSERT INTO staffs VALUES (1, 1, 'Admin', 'HQ');
INSERT INTO documenttype VALUES (3, 'Packing', 0, 0), (1002, 'Bakery packing', 1, 1);
