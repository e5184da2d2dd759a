-- Reference rows and a small set of master rows to try the page with
INSERT INTO documenttype VALUES
  (1, 'Receive Document', 'RC', 1),
  (6, 'Transfer Out Document', 'TO', -1),
  (17, 'Transfer Request Document', 'TR', 0);

INSERT INTO documentstatus VALUES
  (0, 1, 'ร่าง'), (1, 1, 'รออนุมัติ'), (2, 1, 'อนุมัติ'), (3, 1, 'เสร็จสมบูรณ์'), (4, 1, 'ยกเลิก'), (99, 1, 'ยกเลิก'),
  (0, 2, 'Draft'), (1, 2, 'Wait'), (2, 2, 'Approve'), (3, 2, 'Complete'), (4, 2, 'Cancel'), (99, 2, 'Cancel');

INSERT INTO property VALUES (0, 1, '#,##0.00', '#,##0.00');

INSERT INTO productlevel VALUES (1, 'Head Office Store', 0), (2, 'Branch Kitchen', 0), (3, 'Branch Bar', 0);

INSERT INTO staffrole VALUES (1, 'Manager', 1, 1, 1), (2, 'Clerk', 0, 0, 0);
INSERT INTO staffs VALUES (1, 1, 'Somchai', 'Jaidee'), (2, 2, 'Suda', 'Rakdee');

INSERT INTO staffroleinventory VALUES
  (1, 6, 1), (1, 6, 2), (1, 6, 3), (1, 17, 1), (1, 17, 2), (1, 17, 3),
  (2, 6, 1), (2, 6, 2), (2, 6, 3);

INSERT INTO department VALUES ('D01', 'Kitchen', 0), ('D02', 'Bar', 0);

INSERT INTO unitlarge VALUES (1, 'Kilogram'), (2, 'Bag'), (3, 'Bottle'), (4, 'Box');
INSERT INTO material VALUES (1, 'M001', 'Flour', 0), (2, 'M002', 'Sugar', 0), (3, 'M003', 'Milk', 0);
INSERT INTO materialunit VALUES
  (1, 1, 1, 1, 20, 1), (1, 2, 1, 25, 450, 0),
  (2, 1, 1, 1, 30, 1), (2, 2, 1, 10, 280, 0),
  (3, 3, 1, 1, 45, 1), (3, 4, 1, 12, 500, 0);

-- an approved receiving document that gives the head office store its stock
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, InventoryID, DocumentStatus, InsertStaffID, ApproveStaffID)
  VALUES (1, 1, 1, 1, DATE_SUB(CURDATE(), INTERVAL 30 DAY), 1, 2, 1, 1);
INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitLargeID, Amount) VALUES (1, 1, 1, 2, 4), (1, 1, 2, 1, 50), (1, 1, 3, 4, 4);

-- an approved transfer request from the branch kitchen to the head office store
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, InventoryID, ToInventoryID, DocumentStatus, InsertStaffID, ApproveStaffID)
  VALUES (2, 2, 17, 1, DATE_SUB(CURDATE(), INTERVAL 1 DAY), 2, 1, 2, 1, 1);
INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitLargeID, Amount) VALUES (2, 2, 1, 1, 10), (2, 2, 3, 4, 1);
