-- The tables the library reads, for PostgreSQL. Loading it again empties them.
DROP TABLE IF EXISTS InternalPODetail, InternalPO, Store, City, Currency, Setup;
CREATE TABLE Setup (ClientName text);
CREATE TABLE Currency (CurrencyCode integer PRIMARY KEY, ShortDescription text);
CREATE TABLE City (CityCode integer PRIMARY KEY, CityName text);
CREATE TABLE Store (
    StoreCode integer PRIMARY KEY, StoreName text, StoreBrandName text,
    Address1 text, Address2 text, Address3 text, City integer NOT NULL DEFAULT 0, Pincode text,
    LandLine text, Mobile text, TINNumber text, CSTNumber text, DLNumber text,
    Precision integer NOT NULL DEFAULT 2);
CREATE TABLE InternalPO (
    ID integer PRIMARY KEY, TransID integer, RCode integer, StoreCode integer, Series text,
    Number integer, IPODate date, Pending boolean, WarehouseCode integer, IndentTime text,
    NetQuantity numeric, SubTotal numeric, TotalVat numeric, TotalAmount numeric, UserName text);
CREATE TABLE InternalPODetail (
    POID integer REFERENCES InternalPO, LineNo integer, ProductName text,
    AlternateProductCodes text, PurchaseUnit text, IndentQuantity numeric,
    PurchasePrice numeric, TaxDescription text, Amount numeric, PRIMARY KEY (POID, LineNo));
