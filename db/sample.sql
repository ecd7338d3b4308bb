-- Sample data: one store with its quantity precision, one customer and one wholesale bill.
INSERT INTO stores (store_code, store_name, brand_name, setup_name, address1, address2, city_name, pincode,
        land_line, mobile, tin_number, cst_number, decimal_places)
    VALUES (1, 'Jalnolor Impex Pvt Ltd', 'Jalnolor Wholesale Mart', 'Jalnolor Impex', '14/220 Metro Plaza',
        'Mavoor Road', 'Calicut', '673004', '0495-2720000', '9447000001', '32110000001', '32110000001C', 2);

INSERT INTO store_options (store_code, param_key, option_value) VALUES (1, 'Precision4Quantity', '3');

INSERT INTO customers (customer_code, customer_name, address1, address2, city_name, pincode, phone, mobile,
        tin_number, cst_number)
    VALUES ('C001', 'Malabar Traders', 'Door 5/112', 'Court Road', 'Manjeri', '676121', '0483-2760000',
        '9847000002', '32120000002', '32120000002C');

INSERT INTO bills (bill_id, store_code, bill_date, bill_series, bill_number, bill_type, customer_code)
    VALUES (1, 1, '2026-12-01', 'WS', 15, 2, 'C001');

INSERT INTO bill_lines (bill_id, line_number, product_code, product_name, unit_description, price, quantity, tax_percent)
    VALUES (1, 1, 'RC-5KG/BASMATI', 'Basmati Rice 5 Kg', 'Bag', 450.00, 10, 5.00),
        (1, 2, 'SG-1KG', 'Sugar 1 Kg', 'Kg', 42.50, 25.5, 5.00),
        (1, 3, 'CO-1L/SUNFLOWER', 'Sunflower Oil 1 Litre', 'Ltr', 135.00, 12, 12.50);
