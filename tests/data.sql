-- Test data beside db/sample.sql: a store known by its setup name alone with a zero precision,
-- one known by its store name alone with 3 decimal places, a bill of each, and a retail bill of
-- the sample store that the wholesale print must not select.
INSERT INTO stores (store_code, store_name, setup_name, decimal_places)
    VALUES (2, 'Second Store', 'Jalnolor Setup Two', 0), (3, 'Jalnolor Store Three', NULL, 3);

INSERT INTO bills (bill_id, store_code, bill_date, bill_series, bill_number, bill_type, customer_code)
    VALUES (2, 2, '2026-12-01', 'WS', 15, 2, 'C001'), (3, 3, '2026-12-01', 'WS', 15, 2, 'C001'),
        (4, 1, '2026-12-01', 'RT', 15, 1, 'C001');

INSERT INTO bill_lines (bill_id, line_number, product_code, product_name, unit_description, price, quantity, tax_percent)
    VALUES (2, 1, 'SG-1KG', 'Sugar 1 Kg', 'Kg', 42.50, 2, 5.00), (3, 1, 'SG-1KG', 'Sugar 1 Kg', 'Kg', 42.50, 2, 5.00),
        (4, 1, 'SG-1KG', 'Sugar 1 Kg', 'Kg', 42.50, 2, 5.00);
