-- The data the program starts with. Staff 'admin', password 'admin' (stored as its SHA1 hash).
INSERT INTO staffs VALUES (1, 'admin', UPPER(SHA1('admin')), 'Somchai', 'Jaidee', 1);
-- 18 PO document, 19 approve, 20 cancel.
INSERT INTO staffpermission VALUES (1, 18), (1, 19), (1, 20);
INSERT INTO shops VALUES (1, 'Main store'), (2, 'Kitchen store');
INSERT INTO staffroleshop VALUES (1, 1), (1, 2);
INSERT INTO shophqaddress VALUES (1, 'localhost', 'pos'), (2, 'localhost', 'pos');
INSERT INTO companyprofile VALUES (1, 'Siam Foods Co., Ltd.'), (2, 'Siam Foods Kitchen Co., Ltd.');
INSERT INTO vendorgroup VALUES (1, 'Fresh food', 1), (2, 'Dry goods', 1);
INSERT INTO vendors VALUES (1, 1, 1, 'Bangkok Fresh Market', 1, 30), (2, 1, 1, 'Green Farm', 0, 0), (3, 2, 1, 'Rice and Noodle Trading', 1, 15);
INSERT INTO materials VALUES (1, 'M001', 'Jasmine rice', 2), (2, 'M002', 'Chicken breast', 1), (3, 'M003', 'Fish sauce', 0);
INSERT INTO units VALUES (1, 'kg'), (2, 'bag'), (3, 'bottle'), (4, 'case');
INSERT INTO materialunit VALUES (1, 1, 40, 0), (1, 2, 950, 1), (2, 1, 120, 1), (3, 3, 35, 1), (3, 4, 400, 0);
INSERT INTO mappingsuppliermaterialcode VALUES ('M001', 'SUP-RICE-25'), ('M003', 'SUP-FS-700');
INSERT INTO documenttype VALUES (1, 'Purchase Order', 'PO');
INSERT INTO documenttypeproperty VALUES (1, 0, 0, 0);
INSERT INTO documenttemplate VALUES (1, 1, 'Weekly rice order', 3, 2, 0);
INSERT INTO documenttemplatedetail VALUES (1, 1, 1, 2, 2, 950, 2), (1, 1, 3, 3, 6, 35, 0);
INSERT INTO globalproperty VALUES (1, 0, 7, '#,##0.00', '#,##0.00');
-- 3/1/16 company list shown; 3/1/24 supplier material code column; 3/1/17 send PO to supplier.
INSERT INTO ProgramPropertyValue VALUES (3, 1, 16, '1'), (3, 1, 24, '0'), (3, 1, 17, '0');
