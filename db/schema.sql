-- The tables that the bill prints read, and the functions that return a store, a customer or
-- a bill as the XML text that the prints read. Each function leaves out an attribute whose
-- value is null and returns 'No Record Found' when nothing matches.

CREATE TABLE stores (
    store_code     integer PRIMARY KEY,
    store_name     text NOT NULL,
    brand_name     text,
    setup_name     text,
    address1       text,
    address2       text,
    address3       text,
    city_name      text,
    pincode        text,
    land_line      text,
    mobile         text,
    tin_number     text,
    cst_number     text,
    decimal_places integer
);

CREATE TABLE customers (
    customer_code text PRIMARY KEY,
    customer_name text NOT NULL,
    address1      text,
    address2      text,
    address3      text,
    city_name     text,
    pincode       text,
    phone         text,
    mobile        text,
    tin_number    text,
    cst_number    text
);

CREATE TABLE store_options (
    store_code   integer NOT NULL REFERENCES stores,
    param_key    text NOT NULL,
    option_value text NOT NULL,
    PRIMARY KEY (store_code, param_key)
);

-- bill_type: 1 retail, 2 wholesale.
CREATE TABLE bills (
    bill_id       integer PRIMARY KEY,
    store_code    integer NOT NULL REFERENCES stores,
    bill_date     date NOT NULL,
    bill_series   text NOT NULL,
    bill_number   integer NOT NULL,
    bill_type     integer NOT NULL,
    customer_code text NOT NULL REFERENCES customers,
    UNIQUE (store_code, bill_date, bill_series, bill_number, bill_type)
);

CREATE TABLE bill_lines (
    bill_id          integer NOT NULL REFERENCES bills,
    line_number      integer NOT NULL,
    product_code     text NOT NULL,
    product_name     text NOT NULL,
    unit_description text NOT NULL,
    price            numeric(12, 2) NOT NULL,
    quantity         numeric(12, 3) NOT NULL,
    tax_percent      numeric(5, 2) NOT NULL,
    PRIMARY KEY (bill_id, line_number)
);

CREATE FUNCTION ssp_GetStoreDetails4PrintOut(p_store_code integer) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce((
        SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
            store_name AS "StoreName", brand_name AS "StoreBrandName", setup_name AS "SetUpName",
            address1 AS "Address1", address2 AS "Address2", address3 AS "Address3",
            city_name AS "CityName", pincode AS "Pincode", land_line AS "LandLine", mobile AS "Mobile",
            tin_number AS "TINNumber", cst_number AS "CSTNumber", decimal_places AS "Precision")))::text
        FROM stores WHERE store_code = p_store_code), 'No Record Found')
$$;

CREATE FUNCTION ssp_GetCustomerDetails4PrintOut(p_customer_code text) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce((
        SELECT xmlelement(name "CustomerDetails", xmlelement(name "Customer", xmlattributes(
            cst_number AS "CSTNumber", tin_number AS "TINNumber")))::text
        FROM customers WHERE customer_code = p_customer_code), 'No Record Found')
$$;

CREATE FUNCTION ssp_GetBillCopyHeader4Print(p_bill_date date, p_bill_number integer, p_bill_series text,
        p_store_code integer, p_bill_type integer) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce((
        SELECT xmlelement(name "BillInfo", xmlelement(name "BillHeader", xmlattributes(
            b.customer_code AS "CustomerCode", to_char(b.bill_date, 'DD/MM/YYYY') AS "BillDate",
            c.customer_name AS "CustomerName", c.address1 AS "Address1", c.address2 AS "Address2",
            c.address3 AS "Address3", c.city_name AS "CACityName", c.pincode AS "CAPincode",
            c.phone AS "CAPhone", c.mobile AS "CAMobile")))::text
        FROM bills b JOIN customers c ON c.customer_code = b.customer_code
        WHERE b.bill_date = p_bill_date AND b.bill_number = p_bill_number AND b.bill_series = p_bill_series
            AND b.store_code = p_store_code AND b.bill_type = p_bill_type), 'No Record Found')
$$;

-- GrossAmount is price times quantity, TaxAmount its tax rounded to 2 places and TransAmount
-- their sum.
CREATE FUNCTION ssp_GetBillCopyDetail4Print(p_bill_date date, p_bill_number integer, p_bill_series text,
        p_store_code integer, p_bill_type integer) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce((
        SELECT xmlelement(name "BillInfo", xmlagg(xmlelement(name "Product", xmlattributes(
            l.line_number AS "SNo", l.product_code AS "AlternateProductCodes", l.product_name AS "ProductFullName",
            l.price AS "Price", l.quantity AS "Quantity", l.unit_description AS "UnitDescription",
            a.gross AS "GrossAmount", l.tax_percent AS "Tax", a.tax AS "TaxAmount", a.gross + a.tax AS "TransAmount"))
            ORDER BY l.line_number))::text
        FROM bills b JOIN bill_lines l ON l.bill_id = b.bill_id
            CROSS JOIN LATERAL (SELECT l.price * l.quantity AS gross, round(l.price * l.quantity * l.tax_percent / 100, 2) AS tax) a
        WHERE b.bill_date = p_bill_date AND b.bill_number = p_bill_number AND b.bill_series = p_bill_series
            AND b.store_code = p_store_code AND b.bill_type = p_bill_type
        HAVING count(*) > 0), 'No Record Found')
$$;
