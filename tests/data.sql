-- Test data, loaded into the page's database by tests/run (as root); dates are relative to today, the page's default range
-- being the 1st of last month to today. inventory_hq is the head office's database of HQ mode.
CREATE DATABASE IF NOT EXISTS inventory_hq;
USE inventory_hq;
SOURCE db/schema.sql
DELETE FROM productlevel; DELETE FROM staffroleinventory; DELETE FROM inventoryview; DELETE FROM document;
INSERT INTO productlevel VALUES (10, 'HQ Central Warehouse'), (11, 'HQ Branch');
INSERT INTO staffroleinventory VALUES (2, 2, 10);
INSERT INTO inventoryview VALUES (2, 10, 11);
INSERT INTO document VALUES (1, 1, 2, 'HQ-R-001', CURDATE() - INTERVAL 1 DAY, NULL, 1, 10, 11, '', NULL, NULL);

USE inventory;
DELETE FROM productlevel; DELETE FROM staffroleinventory; DELETE FROM inventoryview; DELETE FROM document;
DELETE FROM documentbatch; DELETE FROM documentbatchdetail; DELETE FROM ipconnection; DELETE FROM programproperty;
INSERT INTO ipconnection VALUES (1, '127.0.0.1', 'inventory_hq');
INSERT INTO programproperty VALUES (17, 1);
INSERT INTO productlevel VALUES (1, 'Head Office'), (10, 'Central Warehouse'), (11, 'Branch North'), (12, 'Branch South'),
    (13, 'Branch East'), (20, 'Paging Store'), (21, 'Paging Target');
-- Document types: 1 stock count and request, 2 request, 3 transfer, 4 receive, 6 paging. Staff role 7 has no inventories for transfers.
INSERT INTO staffroleinventory VALUES (2, 1, 10), (2, 2, 10), (2, 2, 11), (2, 3, 10), (2, 3, 11), (2, 4, 10), (2, 6, 20), (7, 2, 12);
INSERT INTO inventoryview VALUES (1, 10, 1), (2, 11, 10), (2, 12, 10), (2, 13, 10), (3, 10, 11), (3, 10, 12), (3, 11, 10),
    (4, 10, 11), (4, 10, 12), (6, 20, 21);

SET @day = CURDATE() - INTERVAL 1 DAY, @old = CURDATE() - INTERVAL 4 MONTH, @later = CURDATE() + INTERVAL 2 MONTH;
INSERT INTO document VALUES
    (1, 1, 3, 'T-001', @day, NULL, 1, 10, 11, 'first <b>transfer</b>', NULL, NULL),
    (2, 1, 3, 'T-002', @day, NULL, 1, 10, 12, '', NULL, NULL),
    (3, 1, 3, 'T-003', @day, NULL, 2, 10, 11, '', NULL, NULL),
    (4, 1, 3, 'T-004', @old, NULL, 1, 10, 11, '', NULL, NULL),
    (5, 1, 3, 'T-005', @day, NULL, 1, 11, 10, '', NULL, NULL),
    (6, 1, 3, 'T-006', @day, NULL, 99, 10, 12, '', NULL, NULL),
    (7, 1, 3, 'T-007', @day, NULL, 2, 10, 11, '', NULL, NULL),
    (8, 1, 3, 'D-001', @day, @later, 4, 10, 11, '', NULL, NULL),
    (9, 1, 3, 'D-002', @old, @day, 4, 10, 11, '', NULL, NULL),
    (10, 1, 3, 'D-003', @day, NULL, 4, 10, 11, '', NULL, NULL),
    (11, 1, 4, 'RO-001', @day, NULL, 1, 10, 11, '', 7, 1),
    (12, 1, 4, 'RO-002', @day, NULL, 1, 10, 11, '', NULL, NULL),
    (21, 1, 2, 'R-001', @day, NULL, 2, 10, 11, '', NULL, NULL),
    (22, 1, 2, 'R-002', @day, NULL, 3, 10, 11, '', NULL, NULL),
    (23, 1, 2, 'R-003', @day, NULL, 1, 10, 11, '', NULL, NULL),
    (24, 1, 2, 'R-004', @day, NULL, 2, 10, 11, '', NULL, NULL),
    (25, 1, 2, 'R-005', @day, NULL, 2, 11, 10, '', NULL, NULL),
    (26, 1, 2, 'R-006', @day, NULL, 2, 11, 10, '', NULL, NULL),
    (27, 1, 2, 'R-007', @day, NULL, 2, 11, 10, '', NULL, NULL),
    (28, 1, 2, 'R-008', @day, NULL, 2, 13, 10, '', NULL, NULL),
    (31, 1, 1, 'S-001', @day, NULL, 1, 10, 1, '', NULL, NULL);
INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, InventoryID, ToInventoryID)
    SELECT 1000 + seq, 1, 6, CONCAT('P-', LPAD(seq, 3, '0')), @day, 1, 20, 21 FROM seq_1_to_501;
INSERT INTO documentbatch VALUES
    (1, 1, 2, 'B-001', @day, 1, 10, 'batch <i>one</i>'),
    (2, 1, 2, 'B-002', @day, 2, 10, ''),
    (3, 1, 2, 'B-003', @day, 4, 11, ''),
    (4, 1, 2, 'B-004', @old, 1, 10, ''),
    (5, 1, 2, 'B-005', @day, 1, 11, '');
INSERT INTO documentbatchdetail VALUES (1, 1, 24, 1);
