-- A small sample for the example and the tests: two stores, transfers from store 1 to store 2
-- (valid with two lines, cancelled, without lines), one from and one to store 9, which has no
-- store details, one from store 2 to store 1, the footer option with store 1's own value, and the
-- client's name.
INSERT INTO Store VALUES
    (1, 'Central Warehouse', 'Plot 12', 'Industrial Area', 'Pune', '020-5550100', '27AAACF1234', 'CST-1001', 'DL-77', 'Fennoren', 2, 0),
    (2, 'City Mall Store', 'Shop 4, City Mall', '', 'Mumbai', '022-5550200', '27AAACF5678', '', '', '', 2, 0);

INSERT INTO TransferIn VALUES
    (2, 1, '2026-12-01', 105, 0, 'Urgent restock'),
    (2, 1, '2026-12-02', 106, 1, ''),
    (2, 1, '2026-12-03', 107, 0, ''),
    (2, 9, '2026-12-04', 108, 0, ''),
    (9, 1, '2026-12-04', 110, 0, ''),
    (1, 2, '2026-12-05', 109, 0, '');

INSERT INTO TransferInDetail VALUES
    (2, 1, '2026-12-01', 105, 1, 'Cotton Shirt', '8901234500011', 'B-SH-01', 'SH-100', 'Blue', 'M', 2, 1250, 2500),
    (2, 1, '2026-12-01', 105, 2, 'Denim Jeans', '8901234500028', 'B-JN-07', 'JN-220', 'Black', '32', 3, 3245.20, 9735.60),
    (2, 1, '2026-12-02', 106, 1, 'Cotton Shirt', '8901234500011', 'B-SH-01', 'SH-100', 'Blue', 'L', 1, 1250, 1250),
    (2, 9, '2026-12-04', 108, 1, 'Cotton Shirt', '8901234500011', 'B-SH-01', 'SH-100', 'Blue', 'S', 1, 1250, 1250),
    (1, 2, '2026-12-05', 109, 1, 'Denim Jeans', '8901234500028', 'B-JN-07', 'JN-220', 'Black', '30', 1, 3245.20, 3245.20);

INSERT INTO OptionParameter VALUES (1, 5, 'TOutFooterMsg', 'Thank you', true);
INSERT INTO Option4Store VALUES (1, 5, 1, 'Thank you from Central Warehouse');
INSERT INTO Setup VALUES ('Fennoren Retail');
