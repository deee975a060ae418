-- The rows the page needs to open and be used.
INSERT INTO property VALUES (0, 7, 2, 2, 0, 0, 1);
INSERT INTO documenttype (DocumentTypeID, DocumentTypeName, DocumentTypeHeader) VALUES
  (46, 'Transfer with cost', 'TC'),
  (17, 'Material request', 'RQ');
INSERT INTO inventory VALUES (1, 'Central store'), (2, 'Branch Silom'), (3, 'Branch Siam');
INSERT INTO staffrole VALUES (1, 'Store manager', 1, 1, 1);
INSERT INTO staffroleinventory VALUES (1, 1), (1, 2), (1, 3);
INSERT INTO staffs VALUES (1, 1, 'Somchai', 'Jaidee');
INSERT INTO materials VALUES
  (1, 'M001', 'Rice 5 kg', 0, 1, 0),
  (2, 'M002', 'Fish sauce', 2, 2, 0),
  (3, 'M003', 'Cooking oil', 1, 1, 0);
INSERT INTO materialunit VALUES
  (1, 1, 'Bag', 1, 1, 150, 1), (1, 2, 'Pack of 10', 1, 10, 1450, 0),
  (2, 3, 'Bottle', 1, 1, 25, 1), (2, 4, 'Case of 12', 1, 12, 280, 0),
  (3, 5, 'Box of 6', 1, 6, 300, 0), (3, 6, 'Bottle', 1, 1, 52, 1);
INSERT INTO stock VALUES (1, 1, 100), (1, 2, 240), (1, 3, 60), (2, 1, 5), (2, 2, 24);
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentStatus, DocumentNumber, DocumentDate, InventoryID, ToInventoryID, InsertStaffID, UpdateStaffID, ApproveStaffID) VALUES
  (1, 2, 17, 2, 'RQ2-0001', CURDATE(), 2, 1, 1, 1, 1);
INSERT INTO docdetail (DocumentID, MaterialID, UnitLargeID, Amount, PricePerUnit, DiscountAmount, DiscountPercent, MaterialDiscount, MaterialNetPrice, MaterialVAT, MaterialVATType) VALUES
  (1, 1, 1, 10, 150, 0, 0, 0, 1500, 0, 0),
  (1, 2, 4, 2, 280, 0, 0, 0, 560, 39.2, 2);
INSERT INTO template VALUES (1, 1, 46, 'Weekly branch supply');
INSERT INTO templatedetail (TemplateID, ShopID, MaterialID, UnitLargeID, Amount) VALUES (1, 1, 1, 1, 4), (1, 1, 3, 6, 6);
