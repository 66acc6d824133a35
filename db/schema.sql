-- The database of the wholesale bill print (PostgreSQL): stores, customers, store options, the wholesale bills and
-- their lines, and the functions that return them as the XML text that ShowWSPrintNew.aspx reads.
-- A NULL value leaves its attribute out: a store's fax, a customer's land line, a line's abatement.

CREATE TABLE stores (
    store_code integer PRIMARY KEY,
    store_brand_name text NOT NULL DEFAULT '',
    address1 text NOT NULL DEFAULT '',
    address2 text NOT NULL DEFAULT '',
    address3 text NOT NULL DEFAULT '',
    city_name text NOT NULL DEFAULT '',
    pincode text NOT NULL DEFAULT '',
    land_line text NOT NULL DEFAULT '',
    mobile text NOT NULL DEFAULT '',
    fax text,
    email text NOT NULL DEFAULT '',
    tin_number text NOT NULL DEFAULT '',
    cst_number text NOT NULL DEFAULT ''
);

CREATE TABLE customers (
    customer_code text PRIMARY KEY,
    customer_name text NOT NULL DEFAULT '',
    ca_address1 text NOT NULL DEFAULT '',
    ca_address2 text NOT NULL DEFAULT '',
    ca_address3 text NOT NULL DEFAULT '',
    ca_city_name text NOT NULL DEFAULT '',
    ca_pin_code text NOT NULL DEFAULT '',
    ca_land_line text,
    ca_mobile text NOT NULL DEFAULT '',
    tin_number text NOT NULL DEFAULT '',
    cst_number text NOT NULL DEFAULT ''
);

-- A store's options, by group and id or by key: 2/49 PricePrecision (decimals of prices),
-- 1/118 (1: an invalid bill gets a watermark), 1/119 (the watermark's text).
CREATE TABLE store_options (
    store_code integer NOT NULL REFERENCES stores,
    option_group integer NOT NULL,
    option_id integer NOT NULL,
    param_key text NOT NULL DEFAULT '',
    option_value text NOT NULL,
    PRIMARY KEY (store_code, option_group, option_id)
);

CREATE TABLE ws_bills (
    store_code integer NOT NULL REFERENCES stores,
    bill_date date NOT NULL,
    bill_series text NOT NULL,
    bill_number integer NOT NULL,
    trans_id integer NOT NULL DEFAULT 1,             -- 2: a sales return
    transaction_validity integer NOT NULL DEFAULT 0, -- 1: invalid
    customer_code text NOT NULL REFERENCES customers,
    transport text NOT NULL DEFAULT '',
    lr_number text NOT NULL DEFAULT '',
    lr_date date,
    area_name text NOT NULL DEFAULT '',
    doc_by text NOT NULL DEFAULT '',
    bank text NOT NULL DEFAULT '',
    agent_name text NOT NULL DEFAULT '',
    ttl_mrp_value numeric(12, 2),
    discount_percentage numeric(5, 2),
    discount_amount numeric(12, 2),
    tax_description text NOT NULL DEFAULT '',
    ttl_tngst_amount numeric(12, 2),
    grand_total numeric(12, 2) NOT NULL,
    remarks text NOT NULL DEFAULT '',
    PRIMARY KEY (store_code, bill_date, bill_series, bill_number)
);

CREATE TABLE ws_bill_lines (
    store_code integer NOT NULL,
    bill_date date NOT NULL,
    bill_series text NOT NULL,
    bill_number integer NOT NULL,
    line_number integer NOT NULL,
    chapter_number text NOT NULL DEFAULT '',
    product_name text NOT NULL DEFAULT '',
    alternate_product_codes text NOT NULL DEFAULT '',
    garment_type_desc text NOT NULL DEFAULT '',
    size_desc text NOT NULL DEFAULT '',
    quantity integer NOT NULL,
    rate numeric(12, 2) NOT NULL,
    abate numeric(5, 2),            -- % of MRP abated for excise
    accessable_value numeric(12, 2) NOT NULL DEFAULT 0,
    hcenvat numeric(5, 2),          -- excise duty %
    cenvat numeric(12, 2) NOT NULL DEFAULT 0, -- excise duty amount
    PRIMARY KEY (store_code, bill_date, bill_series, bill_number, line_number),
    FOREIGN KEY (store_code, bill_date, bill_series, bill_number) REFERENCES ws_bills
);

CREATE FUNCTION ssp_GetStoreDetails4PrintOut("StoreCode" text) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        store_brand_name AS "StoreBrandName", address1 AS "Address1", address2 AS "Address2", address3 AS "Address3",
        city_name AS "CityName", pincode AS "Pincode", land_line AS "LandLine", mobile AS "Mobile", fax AS "Fax",
        email AS "Email", tin_number AS "TINNumber", cst_number AS "CSTNumber")))::text
    FROM stores WHERE store_code = "StoreCode"::integer
$$;

CREATE FUNCTION ssp_GetCustomerDetails4PrintOut("CustomerCode" text) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "CustomerDetails", xmlelement(name "Customer", xmlattributes(
        customer_name AS "CustomerName", ca_address1 AS "CAAddress1", ca_address2 AS "CAAddress2",
        ca_address3 AS "CAAddress3", ca_city_name AS "CACityName", ca_pin_code AS "CAPinCode",
        ca_land_line AS "CALandLine", ca_mobile AS "CAMobile", tin_number AS "TINNumber", cst_number AS "CSTNumber")))::text
    FROM customers WHERE customer_code = "CustomerCode"
$$;

-- Mode 'Header': a BillHeader a line, with its excise values; Mode 'HeaderTotal': the bill's particulars and totals.
-- NULL (no BillInfo) where the bill isn't there.
CREATE FUNCTION ssp_GetWSHeader4PrintNew("BillDate" text, "BSeries" text, "BNumber" integer, "SCode" text, "Mode" text)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT CASE "Mode"
    WHEN 'Header' THEN (
        SELECT xmlelement(name "BillInfo", xmlagg(xmlelement(name "BillHeader", xmlattributes(
            abate AS "Abate", accessable_value AS "AccessableValue",
            coalesce(hcenvat::text, '') AS "HCenvat", cenvat AS "CenVAT")) ORDER BY line_number))::text
        FROM ws_bill_lines
        WHERE store_code = "SCode"::integer AND bill_date = "BillDate"::date AND bill_series = "BSeries" AND bill_number = "BNumber"
        HAVING count(*) > 0)
    WHEN 'HeaderTotal' THEN (
        SELECT xmlelement(name "BillInfo", xmlelement(name "BillHeaderTotal", xmlattributes(
            b.customer_code AS "CustomerCode", b.transaction_validity AS "TransactionValidity",
            to_char(b.bill_date, 'DD/MM/YYYY') AS "BillDate", b.trans_id AS "TransID", b.transport AS "Transport",
            b.lr_number AS "LRNumber", coalesce(to_char(b.lr_date, 'DD/MM/YYYY'), '') AS "LRDate",
            b.area_name AS "AreaName", b.doc_by AS "DocBy", b.bank AS "Bank", b.agent_name AS "AgentName",
            coalesce(b.ttl_mrp_value::text, '') AS "TtlMRPValue",
            coalesce(b.discount_percentage::text, '') AS "DiscountPercentage",
            coalesce(b.discount_amount::text, '') AS "DiscountAmount", b.tax_description AS "TaxDescription",
            coalesce(b.ttl_tngst_amount::text, '') AS "TtlTNGSTAmount", b.grand_total AS "GrandTotal",
            (SELECT coalesce(sum(l.quantity), 0) FROM ws_bill_lines l
             WHERE (l.store_code, l.bill_date, l.bill_series, l.bill_number) = (b.store_code, b.bill_date, b.bill_series, b.bill_number)) AS "TtlQuantity",
            b.remarks AS "Remarks")))::text
        FROM ws_bills b
        WHERE b.store_code = "SCode"::integer AND b.bill_date = "BillDate"::date AND b.bill_series = "BSeries" AND b.bill_number = "BNumber")
    END
$$;

-- A BillDetail a line; Amount is the line's rate. NULL where the bill has no lines.
CREATE FUNCTION ssp_GetWSalesDetail4Print("BillDate" text, "BSeries" text, "BNumber" integer, "SCode" text)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "BillDetails", xmlagg(xmlelement(name "BillDetail", xmlattributes(
        size_desc AS "SizeDesc", quantity AS "Quantity", rate AS "Amount", chapter_number AS "ChapterNumber",
        product_name AS "ProductName", alternate_product_codes AS "AlternateProductCodes",
        garment_type_desc AS "GarmentTypeDesc")) ORDER BY line_number))::text
    FROM ws_bill_lines
    WHERE store_code = "SCode"::integer AND bill_date = "BillDate"::date AND bill_series = "BSeries" AND bill_number = "BNumber"
    HAVING count(*) > 0
$$;
