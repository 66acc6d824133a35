-- Test data for the bill print tests: store 901 (no fax) with its options, a customer (no land line), a sale of three
-- lines (two of them article A100 style RN in sizes 80 and 110, one style Boy's) and an invalid sales return (no
-- abatement). Loaded anew before each run.
DELETE FROM ws_bill_lines WHERE store_code = 901;
DELETE FROM ws_bills WHERE store_code = 901;
DELETE FROM store_options WHERE store_code = 901;
DELETE FROM stores WHERE store_code = 901;
DELETE FROM customers WHERE customer_code = 'TC1';

INSERT INTO stores (store_code, store_brand_name, address1, address2, address3, city_name, pincode, land_line, mobile, email, tin_number, cst_number)
VALUES (901, 'Fennoren Knits', '12 Mill Road', 'Gandhi Nagar', 'Tiruppur', 'Tiruppur', '641601', '0421-2201234', '9876543210', 'sales@fennoren.example', '33123456789', '1234567');
INSERT INTO store_options (store_code, option_group, option_id, param_key, option_value) VALUES
    (901, 2, 49, 'PricePrecision', '2'), (901, 1, 118, '', '1'), (901, 1, 119, '', 'Cancelled');
INSERT INTO customers (customer_code, customer_name, ca_address1, ca_address2, ca_city_name, ca_pin_code, ca_mobile, tin_number)
VALUES ('TC1', 'Sri Murugan Textiles', '5 Bazaar Street', 'Town Hall', 'Madurai', '625001', '9443012345', '33987654321');

INSERT INTO ws_bills (store_code, bill_date, bill_series, bill_number, trans_id, transaction_validity, customer_code, transport, lr_number, lr_date,
    area_name, doc_by, bank, agent_name, ttl_mrp_value, discount_percentage, discount_amount, tax_description, ttl_tngst_amount, grand_total, remarks)
VALUES (901, '2026-12-01', 'WS', 17, 1, 0, 'TC1', 'KPN Parcel', 'LR-5521', '2026-12-02', 'Madurai', 'Direct', 'SBI Madurai', 'Ravi',
        1950.00, 5, 97.50, '5%', 93.99, 1973.79, 'Deliver by Friday'),
       (901, '2026-12-03', 'SR', 4, 2, 1, 'TC1', '', '', NULL, '', '', '', '', 240.00, NULL, NULL, '', NULL, 240.00, '');
INSERT INTO ws_bill_lines (store_code, bill_date, bill_series, bill_number, line_number, chapter_number, product_name, alternate_product_codes,
    garment_type_desc, size_desc, quantity, rate, abate, accessable_value, hcenvat, cenvat)
VALUES (901, '2026-12-01', 'WS', 17, 1, '6109', 'Cotton Vest', 'A100', 'RN', '80', 5, 120.00, 30, 420.00, 2, 8.40),
       (901, '2026-12-01', 'WS', 17, 2, '6109', 'Cotton Vest', 'A100', 'RN', '110', 3, 150.00, 30, 315.00, 2, 6.30),
       (901, '2026-12-01', 'WS', 17, 3, '6109', 'Cotton Brief', 'B200', 'Boy''s', 'M', 10, 90.00, 30, 630.00, 2, 12.60),
       (901, '2026-12-03', 'SR', 4, 1, '6109', 'Cotton Vest', 'A100', 'RN', '40', 2, 120.00, NULL, 0, NULL, 0);
