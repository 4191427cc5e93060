-- Sample rows for the example: two inventories, two vendors, a few materials and, in March 2026,
-- a purchase, a receive from PO, a receipt, a transfer-out from the main store to the kitchen
-- with the transfer-in that receives it, and an adjustment. Load it with: bash db/start.sh db/sample.sql
INSERT INTO Property VALUES (1);
INSERT INTO ProductLevel VALUES (1, 'Main Store', 1, NULL, NULL, 1), (2, 'Kitchen', 2, NULL, NULL, 1);
INSERT INTO Staffs VALUES (1, 1, 'Somchai', 'Jaidee');
INSERT INTO StaffRoleAccessInventory VALUES (1, 1), (1, 2);
INSERT INTO VendorGroup VALUES (1, 'VG1', 'Food Suppliers', 1, 0);
INSERT INTO Vendors VALUES (1, 'V001', 'Siam Rice Co.', 1, 1, 0), (2, 'V002', 'Bangkok Sugar Ltd.', 1, 1, 0);
INSERT INTO MaterialGroup VALUES (1, 'MG1', 'Dry Goods', 0);
INSERT INTO MaterialDept VALUES (1, 'MD1', 'Staples', 1, 0);
INSERT INTO Materials VALUES (1, 'M001', 'Jasmine Rice', 1, 'kg', 32, 31.5, 0),
  (2, 'M002', 'White Sugar', 1, 'kg', 24, 23.75, 0), (3, 'M003', 'Fish Sauce', 1, 'bottle', 18, 18, 0);
INSERT INTO DocumentType VALUES (1, 'Purchase', 'PO', 0, 0), (2, 'Receive from PO', 'RO', 0, 0),
  (39, 'Receipt', 'RC', 0, 0), (3, 'Transfer Out', 'TO', 0, 0), (25, 'Transfer In', 'TI', 0, 0),
  (5, 'Adjust Add', 'AA', 1, 0), (6, 'Adjust Reduce', 'AR', 1, 0);
INSERT INTO Document VALUES
  (1, 1, 1, '2026-03-02', 3, 2026, 1, 1, 1, NULL, 1, 'INV-0301', NULL, NULL, NULL),
  (2, 1, 2, '2026-03-04', 3, 2026, 1, 1, 1, NULL, 1, 'INV-0301', 'received in full', NULL, NULL),
  (3, 1, 39, '2026-03-05', 3, 2026, 1, 1, 1, NULL, 2, 'RC-88', NULL, NULL, NULL),
  (4, 1, 3, '2026-03-10', 3, 2026, 1, 1, 1, 2, NULL, NULL, 'for the kitchen', NULL, NULL),
  (5, 1, 25, '2026-03-11', 3, 2026, 1, 1, 2, 1, NULL, NULL, NULL, 4, 1),
  (6, 1, 6, '2026-03-20', 3, 2026, 1, 1, 1, NULL, NULL, NULL, 'broken bottle', NULL, NULL);
INSERT INTO DocDetail (DocumentID, ShopID, ProductID, Qty, PricePerUnit, Discount, VAT) VALUES
  (1, 1, 1, 50, 32, 0, 112), (1, 1, 3, 12, 18, 6, 14.7),
  (2, 1, 1, 50, 32, 0, 112), (2, 1, 3, 12, 18, 6, 14.7),
  (3, 1, 2, 20, 24, 0, 33.6),
  (4, 1, 1, 10, 31.5, 0, 0), (4, 1, 2, 5, 23.75, 0, 0),
  (5, 1, 1, 10, 31.5, 0, 0), (5, 1, 2, 5, 23.75, 0, 0),
  (6, 1, 3, 1, 18, 0, 0);
