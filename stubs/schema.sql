-- Stand-in for the application's database (SQL Server there, PostgreSQL here): the tables that the
-- helpers of stubs/ read, and the routine ssp_GetStoreDetails4PrintOut.
CREATE TABLE Store (
    StoreCode int PRIMARY KEY,
    StoreName text NOT NULL DEFAULT '',
    Address1 text NOT NULL DEFAULT '',
    Address2 text NOT NULL DEFAULT '',
    Address3 text NOT NULL DEFAULT '',
    LandLine text NOT NULL DEFAULT '',
    TINNumber text NOT NULL DEFAULT '',
    CSTNumber text NOT NULL DEFAULT '',
    DLNumber text NOT NULL DEFAULT '',
    StoreBrandName text NOT NULL DEFAULT '',
    Precision int NOT NULL DEFAULT 2,
    QtyPrecision int NOT NULL DEFAULT 0
);

-- A transfer received by StoreCode from FromStoreCode.
CREATE TABLE TransferIn (
    StoreCode int,
    FromStoreCode int,
    TransferInDate date,
    TransferInNumber int,
    TransactionValidity int NOT NULL DEFAULT 0,
    Remarks text NOT NULL DEFAULT '',
    PRIMARY KEY (StoreCode, FromStoreCode, TransferInDate, TransferInNumber)
);

CREATE TABLE TransferInDetail (
    StoreCode int,
    FromStoreCode int,
    TransferInDate date,
    TransferInNumber int,
    SNo int,
    ProductName text NOT NULL DEFAULT '',
    EANCode text NOT NULL DEFAULT '',
    AlphaBatchID text NOT NULL DEFAULT '',
    Article text NOT NULL DEFAULT '',
    Color text NOT NULL DEFAULT '',
    Size text NOT NULL DEFAULT '',
    Quantity numeric(12, 3) NOT NULL,
    MRP numeric(12, 2) NOT NULL,
    GrossAmount numeric(12, 2) NOT NULL,
    PRIMARY KEY (StoreCode, FromStoreCode, TransferInDate, TransferInNumber, SNo)
);

CREATE TABLE OptionParameter (
    OptionGroupID int,
    ParameterID int,
    ParameterKey text NOT NULL,
    ParameterValue text NOT NULL DEFAULT '',
    IsStoreSpecific boolean NOT NULL DEFAULT false,
    PRIMARY KEY (OptionGroupID, ParameterID)
);

-- A store's own value of a store-specific option.
CREATE TABLE Option4Store (
    OptionGroupID int,
    ParameterID int,
    StoreCode int,
    StoreSpecificValue text NOT NULL DEFAULT '',
    PRIMARY KEY (OptionGroupID, ParameterID, StoreCode)
);

CREATE TABLE Setup (
    ClientName text NOT NULL
);

-- The store's details for printing, every attribute present; nothing for an unknown store.
CREATE FUNCTION ssp_GetStoreDetails4PrintOut(int) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
        StoreName AS "StoreName", Address1 AS "Address1", Address2 AS "Address2", Address3 AS "Address3",
        LandLine AS "LandLine", TINNumber AS "TINNumber", CSTNumber AS "CSTNumber", DLNumber AS "DLNumber",
        StoreBrandName AS "StoreBrandName", Precision AS "Precision")))::text
    FROM Store WHERE StoreCode = $1
$$;
