-- Sample records that the larger program's other screens would have entered (staff and roles,
-- inventories, vendor groups and vendors, materials and units, approved purchase orders).
-- Load after db/schema.sql. Money on the PO lines follows the page's rules with VAT rate 7:
-- gross = Amount x PricePerUnit; MaterialDiscount = DiscountAmount or gross x DiscountPercent / 100;
-- X = gross - MaterialDiscount; VAT type 0: VAT 0, net X; 1 (excluded): VAT X*7/100, net X;
-- 2 (included): VAT X*7/107, net X - VAT; rounded to 4 decimals.
SET NAMES utf8mb4;

-- Role 1 may PO, approve and cancel; role 2 may none of these.
INSERT INTO staffrole (StaffRoleID, StaffRoleName, CanPODocument, CanApproveDocument, CanCancelDocument) VALUES
  (1, 'Manager', 1, 1, 1),
  (2, 'Clerk', 0, 0, 0);

INSERT INTO staffs (StaffID, StaffRoleID, StaffFirstName, StaffLastName) VALUES
  (1, 1, 'Anna', 'Manager'),
  (2, 2, 'Ben', 'Clerk');

-- The inventories.
INSERT INTO shop (ShopID, ShopName) VALUES
  (1, 'Main Store'),
  (2, 'Branch Store');

INSERT INTO staffroleinventory (StaffRoleID, ShopID) VALUES
  (1, 1), (1, 2),
  (2, 1);

INSERT INTO vendorgroup (VendorGroupID, ShopID, VendorGroupName) VALUES
  (1, 1, 'Food Suppliers'),
  (2, 1, 'Packaging Suppliers');

INSERT INTO vendors (VendorID, VendorGroupID, ShopID, VendorName) VALUES
  (1, 1, 1, 'Fresh Farm Co.'),
  (2, 1, 1, 'Bean Traders Ltd.'),
  (3, 2, 1, 'Box and Cup Co.'),
  (4, 2, 1, 'Pack Plus');

-- MaterialTaxType: 0 no VAT, 1 VAT excluded, 2 VAT included.
INSERT INTO materials (MaterialID, MaterialCode, MaterialName, MaterialTaxType) VALUES
  (1, 'M001', 'Coffee Beans 1kg', 1),
  (2, 'M002', 'Fresh Milk 1L', 0),
  (3, 'M003', 'Paper Cup', 1),
  (4, 'M004', 'Sugar Syrup', 2);

INSERT INTO materialunit (UnitID, MaterialID, UnitName, UnitSmallAmount, DefaultPrice, IsDefault) VALUES
  (1, 1, 'Piece', 1, 250, 1),
  (2, 1, 'Box', 12, 2900, 0),
  (3, 2, 'Piece', 1, 45, 1),
  (4, 2, 'Box', 12, 520, 0),
  (5, 3, 'Piece', 1, 2.5, 0),
  (6, 3, 'Box', 12, 28, 1),
  (7, 4, 'Piece', 1, 180, 1),
  (8, 4, 'Box', 12, 2100, 0);

-- Approved purchase orders (type 1, status 2) of the Main Store, entered and approved by staff 1.
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentNote,
    DocumentStatus, VendorGroupID, VendorID, InsertStaffID, ApproveStaffID) VALUES
  (1, 1, 1, 1, CURDATE() - INTERVAL 5 DAY, 'Weekly food order', 2, 1, 1, 1, 1),
  (2, 1, 1, 2, CURDATE() - INTERVAL 5 DAY, 'Packaging and beans', 2, 2, 3, 1, 1),
  (3, 1, 1, 3, CURDATE() - INTERVAL 5 DAY, 'Boxes of milk and syrup', 2, 1, 2, 1, 1);

INSERT INTO docdetail (DocDetailID, DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit,
    DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType, RefDocDetailID) VALUES
  -- PO 1: gross 2500, 1080, 900
  (1, 1, 1, 1, 1, 10, 250,  0, 0,   0,   2500,     175,     1, 0),
  (2, 1, 1, 2, 3, 24, 45,   30, 0,  30,  1050,     0,       0, 0),
  (3, 1, 1, 4, 7, 5,  180,  0, 10,  90,  757.0093, 52.9907, 2, 0),
  -- PO 2: gross 140, 5800
  (4, 2, 1, 3, 6, 5,  28,   0, 5,   7,   133,      9.31,    1, 0),
  (5, 2, 1, 1, 2, 2,  2900, 100, 0, 100, 5700,     399,     1, 0),
  -- PO 3: gross 1560, 2100
  (6, 3, 1, 2, 4, 3,  520,  0, 0,   0,   1560,     0,       0, 0),
  (7, 3, 1, 4, 8, 1,  2100, 0, 0,   0,   1962.6168, 137.3832, 2, 0);
