-- The tests' own data: two inventories, groups, departments and materials (one deleted, one prefinished),
-- products with barcode details, documents with and without lines, and a template.
DELETE FROM shops; DELETE FROM materialgroup; DELETE FROM materialdept; DELETE FROM materials;
DELETE FROM document; DELETE FROM docdetail; DELETE FROM documenttemplate; DELETE FROM products;
DELETE FROM productprice; DELETE FROM barcodesupplierinfo; DELETE FROM companyprofile; DELETE FROM barcodedetail;
INSERT INTO shops VALUES (1, 'Head office', 0), (2, 'Branch', 0);
INSERT INTO materialgroup VALUES (1, 'Raw', 0), (2, 'Packing', 0), (3, 'Old', 1);
INSERT INTO materialdept VALUES (11, 1, 'Meat', 0), (12, 1, 'Vegetable', 0), (13, 1, 'Old meat', 1), (21, 2, 'Boxes', 0);
INSERT INTO materials VALUES
  (101, 11, 'M001', 'Pork', '8850001', 1, 0, 0),
  (102, 11, 'M002', 'Beef', '8850002', 1, 1, 0),
  (103, 11, 'M003', 'Chicken', '8850003', 1, 0, 1),
  (104, 12, 'V001', 'Carrot', '8850004', 1, 0, 0),
  (201, 21, 'B001', 'Box', '8850005', 1, 0, 0);
INSERT INTO document VALUES (1, 1, 12, 2026, 'DOC-0001', 'LOT-A'), (2, 1, 12, 2026, 'DOC-0002', NULL), (3, 2, 12, 2026, 'DOC-0003', NULL);
INSERT INTO docdetail VALUES (1, 1, 101, 5), (1, 1, 104, 2);
INSERT INTO documenttemplate VALUES (1, 1);
INSERT INTO products VALUES (501, 'P001', 'หมูสด', 'Pork fresh', 'P8850001', 0), (502, 'P002', 'เนื้อ', 'Beef', 'P8850002', 0);
INSERT INTO productprice VALUES (501, 1, 45.5), (502, 1, 1234.5);
INSERT INTO barcodesupplierinfo VALUES (1, 'Farm Co', 'Farm road');
INSERT INTO companyprofile VALUES (1, 'Shop Co', '1 Main', 'Soi 2', 'Bang Rak', '10500');
INSERT INTO barcodedetail VALUES (101, 501, 1, 1, 1, 'Fresh', 'Made today', '500', 'g', 'R1'), (102, 502, 1, 1, 1, 'Fresh', 'Made today', '1', 'kg', 'R2');
