-- A client, the base currency, a store and its supplying warehouse, one completed order of
-- three lines (IPO 42) and one pending order (IPO 43).
INSERT INTO Setup VALUES ('Fennoren Retail');
INSERT INTO Currency VALUES (1, 'INR');
INSERT INTO City VALUES (1, 'Chennai'), (2, 'Madurai');
INSERT INTO Store VALUES
    (1, 'Fennoren T Nagar', 'Fennoren Fresh', '12 Usman Road', 'T Nagar', 'Near Bus Stand', 1, '600017',
     '044-24341234', NULL, 'TN33011', 'CST4471', 'DL20/21', 2),
    (900, 'Central Warehouse', 'Fennoren Fresh', 'Plot 7', 'SIDCO Estate', NULL, 2, '625008',
     NULL, '9840012345', 'TN33900', NULL, 'DL55/56', 3);
INSERT INTO InternalPO VALUES
    (1, 61, 1, 1, 'IPO', 42, '2026-12-16', false, 900, 'Morning van', 23, 1181.25, 51.25, 1232.50, 'Priya'),
    (2, 61, 1, 1, 'IPO', 43, '2026-12-16', true, 900, 'Evening van', 5, 238.10, 11.90, 250.00, 'Priya');
INSERT INTO InternalPODetail VALUES
    (1, 1, 'Ponni Rice 5kg', 'R5', 'Bag', 10, 52.5, 'VAT 5%', 551.25),
    (1, 2, 'Toor Dal 1kg', 'TD1', 'Pkt', 8, 78.125, 'VAT 4%', 650.00),
    (1, 3, 'Salt 1kg', NULL, 'Pkt', 5, 6.25, 'Exempt', 31.25),
    (2, 1, 'Sugar 1kg', 'S1', 'Pkt', 5, 47.62, 'VAT 5%', 250.00);
