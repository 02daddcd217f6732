-- The tables that the bill and PO prints read, and the lookup routines they call. Each routine
-- returns the XML text whose names the print formats read, or NULL when it finds no row.

CREATE TABLE Setup (
    ClientName text NOT NULL
);

CREATE TABLE Store (
    StoreCode integer PRIMARY KEY,
    StoreBrandName text NOT NULL DEFAULT '',
    Address1 text NOT NULL DEFAULT '',
    Address2 text NOT NULL DEFAULT '',
    Address3 text NOT NULL DEFAULT '',
    CityName text NOT NULL DEFAULT '',
    Pincode text NOT NULL DEFAULT '',
    LandLine text NOT NULL DEFAULT '',
    DLNumber text NOT NULL DEFAULT '',
    TINNumber text NOT NULL DEFAULT ''
);

CREATE TABLE OptionGroup (
    OptionGroupCode integer PRIMARY KEY,
    OptionGroupDescription text NOT NULL
);

CREATE TABLE Option4Store (
    StoreCode integer,
    OptionGroupCode integer,
    ParameterKey text,
    ParameterValue text NOT NULL,
    PRIMARY KEY (StoreCode, OptionGroupCode, ParameterKey)
);

CREATE TABLE NumberSeries (
    SeriesName text PRIMARY KEY,
    LastNumber integer NOT NULL
);

CREATE TABLE Customer (
    CustomerCode integer PRIMARY KEY,
    CustomerName text NOT NULL,
    CAAddress1 text NOT NULL DEFAULT '',
    CAAddress2 text NOT NULL DEFAULT '',
    CAAddress3 text NOT NULL DEFAULT '',
    CACityName text NOT NULL DEFAULT '',
    CAPinCode text NOT NULL DEFAULT ''
);

CREATE TABLE Supplier (
    SupplierCode integer PRIMARY KEY,
    SupplierName text NOT NULL,
    SPAddress1 text NOT NULL DEFAULT '',
    SPAddress2 text NOT NULL DEFAULT '',
    SPAddress3 text NOT NULL DEFAULT '',
    SPLandLine text NOT NULL DEFAULT '',
    POValidityDays integer NOT NULL DEFAULT 0
);

CREATE TABLE Product (
    ProductCode integer PRIMARY KEY,
    ProductName text NOT NULL,
    ManufacturerCode text NOT NULL DEFAULT '',
    PurchaseUnit text NOT NULL DEFAULT '',
    UnitDescription text NOT NULL DEFAULT '',
    TaxDescription text NOT NULL DEFAULT ''
);

CREATE TABLE BillHeader (
    StoreCode integer,
    BillDate date,
    BillSeries text,
    BillNumber integer,
    DoctorName text NOT NULL DEFAULT '',
    CustomerCode integer NOT NULL DEFAULT 0,
    CustomerName text NOT NULL DEFAULT '',
    ROD numeric(12,2) NOT NULL DEFAULT 0,
    DiscountAmount numeric(12,2) NOT NULL DEFAULT 0,
    BillAmount numeric(12,2) NOT NULL,
    PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber)
);

CREATE TABLE BillDetail (
    StoreCode integer,
    BillDate date,
    BillSeries text,
    BillNumber integer,
    LineNumber integer,
    ProductCode integer NOT NULL,
    BatchDescription text NOT NULL DEFAULT '',
    -- As printed on the pack: day/month/year, month/year or empty.
    ExpiryDate text NOT NULL DEFAULT '',
    Quantity integer NOT NULL,
    MRP numeric(12,2) NOT NULL,
    Amount numeric(12,2) NOT NULL,
    PRIMARY KEY (StoreCode, BillDate, BillSeries, BillNumber, LineNumber)
);

CREATE TABLE POHeader (
    StoreCode integer,
    PODate date,
    POSeries text,
    PONumber integer,
    IsPending boolean NOT NULL,
    SupplierCode integer NOT NULL,
    UserName text NOT NULL DEFAULT '',
    ApprovedBy text NOT NULL DEFAULT '',
    SubTotal numeric(12,2) NOT NULL DEFAULT 0,
    TotalVat numeric(12,2) NOT NULL DEFAULT 0,
    TotalAmount numeric(12,2) NOT NULL DEFAULT 0,
    PRIMARY KEY (StoreCode, PODate, POSeries, PONumber)
);

CREATE TABLE PODetail (
    StoreCode integer,
    PODate date,
    POSeries text,
    PONumber integer,
    SNo integer,
    ProductCode integer NOT NULL,
    StockOrdered integer NOT NULL,
    MRP numeric(12,2) NOT NULL,
    TotalPrice numeric(12,2) NOT NULL,
    Vat numeric(12,2) NOT NULL,
    NetAmount numeric(12,2) NOT NULL,
    PRIMARY KEY (StoreCode, PODate, POSeries, PONumber, SNo)
);

CREATE FUNCTION ssp_GetStoreDetails4PrintOut(p_StoreCode text) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        StoreBrandName AS "StoreBrandName", Address1 AS "Address1", Address2 AS "Address2", Address3 AS "Address3",
        CityName AS "CityName", Pincode AS "Pincode", LandLine AS "LandLine", DLNumber AS "DLNumber", TINNumber AS "TINNumber")))::text
    FROM Store WHERE StoreCode = p_StoreCode::integer
$$;

CREATE FUNCTION ssp_GetCustomerDetails4PrintOut(p_CustomerCode text) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "CustomerDetails", xmlelement(name "Customer", xmlattributes(
        CustomerName AS "CustomerName", CAAddress1 AS "CAAddress1", CAAddress2 AS "CAAddress2", CAAddress3 AS "CAAddress3",
        CACityName AS "CACityName", CAPinCode AS "CAPinCode")))::text
    FROM Customer WHERE CustomerCode = p_CustomerCode::integer
$$;

CREATE FUNCTION ssp_GetSupplierDetails4PrintOut(p_SupplierCode text) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "SupplierDetails", xmlelement(name "Supplier", xmlattributes(
        SupplierName AS "SupplierName", SPAddress1 AS "SPAddress1", SPAddress2 AS "SPAddress2", SPAddress3 AS "SPAddress3",
        SPLandLine AS "SPLandLine", POValidityDays AS "POValidityDays")))::text
    FROM Supplier WHERE SupplierCode = p_SupplierCode::integer
$$;

CREATE FUNCTION ssp_BillCopyHeaderXML(p_BillDate date, p_BillSeries text, p_BillNumber integer, p_StoreCode integer) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "BillInfo", xmlelement(name "BillHeader", xmlattributes(
        h.DoctorName AS "DoctorName", h.CustomerCode AS "CustomerCode", h.CustomerName AS "CustomerName",
        (SELECT count(*) FROM BillDetail d WHERE d.StoreCode = h.StoreCode AND d.BillDate = h.BillDate
            AND d.BillSeries = h.BillSeries AND d.BillNumber = h.BillNumber) AS "TotalItems",
        h.ROD AS "ROD", h.DiscountAmount AS "DiscountAmount", h.BillAmount AS "BillAmount")))::text
    FROM BillHeader h
    WHERE h.StoreCode = p_StoreCode AND h.BillDate = p_BillDate AND h.BillSeries = p_BillSeries AND h.BillNumber = p_BillNumber
$$;

CREATE FUNCTION ssp_BillCopyDetailXML(p_BillDate date, p_BillSeries text, p_BillNumber integer, p_StoreCode integer) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "BillInfo", xmlagg(xmlelement(name "Product", xmlattributes(
        d.Quantity AS "Quantity", p.ProductName AS "ProductName", p.ManufacturerCode AS "ManufacturerCode",
        d.BatchDescription AS "BatchDescription", d.ExpiryDate AS "ExpiryDate", d.MRP AS "MRP", d.Amount AS "Amount"))
        ORDER BY d.LineNumber))::text
    FROM BillDetail d JOIN Product p ON p.ProductCode = d.ProductCode
    WHERE d.StoreCode = p_StoreCode AND d.BillDate = p_BillDate AND d.BillSeries = p_BillSeries AND d.BillNumber = p_BillNumber
$$;

-- A saved PO (p_IsPending false) or a pending one; PODate is given as day/month/year.
CREATE FUNCTION ssp_POCopyHeaderXML(p_PODate date, p_POSeries text, p_PONumber integer, p_StoreCode integer, p_IsPending boolean) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "POCopy", xmlelement(name "PO", xmlattributes(
        h.StoreCode AS "SCode", h.POSeries AS "POSeries", h.PONumber AS "PONumber", to_char(h.PODate, 'DD/MM/YYYY') AS "PODate",
        h.SupplierCode AS "SupplierCode", h.UserName AS "UserName", h.ApprovedBy AS "ApprovedBy",
        h.SubTotal AS "SubTotal", h.TotalVat AS "TotalVat", h.TotalAmount AS "TotalAmount")))::text
    FROM POHeader h
    WHERE h.StoreCode = p_StoreCode AND h.PODate = p_PODate AND h.POSeries = p_POSeries AND h.PONumber = p_PONumber AND h.IsPending = p_IsPending
$$;

CREATE FUNCTION ssp_POCopyDetailXML(p_PODate date, p_POSeries text, p_PONumber integer, p_StoreCode integer, p_IsPending boolean) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "PODetails", xmlagg(xmlelement(name "PODetail", xmlattributes(
        d.SNo AS "SNo", p.ProductName AS "ProductName", d.StockOrdered AS "StockOrdered", d.MRP AS "MRP",
        d.TotalPrice AS "TotalPrice", d.Vat AS "Vat", d.NetAmount AS "NetAmount", p.PurchaseUnit AS "PurchaseUnit",
        p.TaxDescription AS "TaxDescription", p.UnitDescription AS "UnitDescription"))
        ORDER BY d.SNo))::text
    FROM PODetail d
    JOIN POHeader h ON h.StoreCode = d.StoreCode AND h.PODate = d.PODate AND h.POSeries = d.POSeries AND h.PONumber = d.PONumber
    JOIN Product p ON p.ProductCode = d.ProductCode
    WHERE d.StoreCode = p_StoreCode AND d.PODate = p_PODate AND d.POSeries = p_POSeries AND d.PONumber = p_PONumber AND h.IsPending = p_IsPending
$$;
