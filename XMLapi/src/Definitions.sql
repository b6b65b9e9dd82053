-- Definitions.sql: the field mappings (table tags) and the export's table list (table [XML API Export]),
-- as SQL text. Off Windows the OleDb stand-in (stubs/OleDb/OleDbStandIn.vb) runs this file into an
-- in-memory SQLite database for a connection whose Data Source names Definitions.mdb; the program's
-- SELECTs then run on it unchanged. Rows: only what the program's code names or reads.
--
-- Column types: YESNO columns come back as Boolean and INT columns as Integer (Mono.Data.Sqlite reads the
-- declared type), TEXT as String, NULL as DBNull, as from the Jet provider. TypeCode, PostransName and
-- PkID compare without regard to case, as Jet does ("Sage50Cust" and "Sage50cust" are one code).
-- Yes/No values: the given SQL asks XML=true (which SQLite reads as 1) and HeaderTab=-1 (Jet's True),
-- so XML holds 1 and HeaderTab holds -1 (header field) or 0 (line field); any other non-zero value reads True.
-- Columns a row leaves out keep the default: STOP, XMLConversionList, XMLExport2, XMLExport3 are 0/NULL in
-- every row. The settings code Sage200XMLsettings (SysSettings.vb) has no rows: the code names no setting field.

CREATE TABLE tags (
    TagID                 INT     NOT NULL,           -- the field's number within its TypeCode; the import's manual cases and account defaults go by it
    TypeCode              TEXT    NOT NULL COLLATE NOCASE,  -- which record type: Sage50cust, Sage50Trans, ... (SysSettings.vb, main.vb, exportSage50.vb, XMLtagToFile.vb)
    PostransName          TEXT    NOT NULL COLLATE NOCASE,  -- the XML tag; its first two letters are the import's prefix (CU, SU, PR, PJ, TH, TL)
    SQLName_              TEXT,                       -- the data object's field the tag maps to (project: the name acc.job.SetFieldByName takes)
    DataTypeID            INT     NOT NULL,           -- 1 heading (a comment in the tag list, never imported), 2 date, 3 double, 4 boolean, 5 integer, 6 text, 7 currency, 8 memo
    TextLen               INT     NOT NULL DEFAULT 0, -- length of a text field
    ConID_                INT,                        -- check on import, hint in the tag list: 1 the list ConversionList_ names, 3 the same but blank allowed, 2 one of its codes
    ConversionList_       TEXT,                       -- ConID_ 1, 3: 'number,ListName' (the import checks TaxCode, NomCode, CountryCode ...; the tag list describes Tax, Nom, CountryCode ...);
                                                      -- ConID_ 2: 'Label,code,text,code,text...'
    XMLConversionList     TEXT,                       -- replaces ConversionList_ when set (no row sets it)
    DefaultValue_         TEXT,                       -- value for a new record when the XML leaves the field out (no row sets it)
    Description_          TEXT,                       -- shown in the export's column list and, without XMLNote, in the tag list
    STOP                  YESNO   NOT NULL DEFAULT 0, -- stop in the debugger on a development machine
    ProcessManuallyImport YESNO   NOT NULL DEFAULT 0, -- the import's code handles the field itself by TagID (read-only fields: it writes nothing)
    Eof                   YESNO   NOT NULL DEFAULT 0, -- the record's key field
    DisplayOrder          INT     NOT NULL,           -- order of fields in every read
    XML                   YESNO   NOT NULL DEFAULT 0, -- listed in the XML tag list (menu Export XML Tag List)
    HeaderTab             YESNO   NOT NULL DEFAULT 0, -- transactions: -1 header field (TH), 0 line field (TL)
    XMLNote               TEXT,                       -- hint in the tag list
    XMLExport1            YESNO   NOT NULL DEFAULT 0, -- offered as an export column where [XML API Export].ExportTagNo = 1
    XMLExport2            YESNO   NOT NULL DEFAULT 0, -- ... ExportTagNo = 2 (no row sets it)
    XMLExport3            YESNO   NOT NULL DEFAULT 0, -- ... ExportTagNo = 3 (no row sets it)
    UNIQUE (TypeCode, PostransName)
);

CREATE TABLE [XML API Export] (
    PkID                  TEXT    NOT NULL COLLATE NOCASE,  -- the accounts application (settings.AccountsAppID)
    codename              TEXT    NOT NULL,           -- the table's code in exportSage50 and in the settings' selected list
    [Order]               INT     NOT NULL,           -- export and list order
    Hidden                YESNO   NOT NULL DEFAULT 0, -- left out of the list
    ExportTagNo           INT     NOT NULL DEFAULT 0, -- which tags.XMLExport<N> column offers its columns (0: no column choice)
    Free                  YESNO   NOT NULL DEFAULT 0, -- exported without a Pro licence (none is: every export asks for one)
    indent                YESNO   NOT NULL DEFAULT 0, -- indented under the table before it in the settings list
    comment               TEXT,                       -- text under the list; <br> breaks the line
    [Desc]                TEXT,                       -- used when comment is blank (no row needs it)
    title                 TEXT,                       -- name in the settings list
    Options               TEXT,                       -- C columns can be chosen, F filter on one field (X date filter: no row)
    DefaultColumns        TEXT,                       -- PostransNames written when no columns were chosen
    ConditionColumns      TEXT,                       -- PostransNames offered for the F filter
    ConditionValues       TEXT,                       -- comparisons offered for the F filter
    LinkToTagsTable       TEXT,                       -- the tags TypeCode its columns come from
    LinkToTagsTableModuleFilter TEXT,                 -- passed along, filters nothing (no row sets it)
    UNIQUE (PkID, codename)
);

-- Sage50cust: customers: import (CU), tag list (C), export customer
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(901, 'Sage50cust', 'Account', NULL, 1, 0, NULL, NULL, NULL, 'Account details', NULL, 0, 0, 10, 1, 0, 0),
(1, 'Sage50cust', 'CuCode', 'ACCOUNT_REF', 6, 8, NULL, NULL, NULL, 'Account code', 'Account code, up to 8 characters: finds the account to update, or is the code of a new one', 0, 1, 20, 1, 0, 1),
(6, 'Sage50cust', 'CuName', 'NAME', 6, 60, NULL, NULL, NULL, 'Name', NULL, 1, 0, 30, 1, 0, 1),
(14, 'Sage50cust', 'CuVATNumber', 'VAT_REG_NUMBER', 6, 20, NULL, NULL, NULL, 'VAT registration number', NULL, 1, 0, 40, 1, 0, 1),
(902, 'Sage50cust', 'Address', NULL, 1, 0, NULL, NULL, NULL, 'Address and contact', NULL, 0, 0, 50, 1, 0, 0),
(7, 'Sage50cust', 'CuAddress1', 'ADDRESS_1', 6, 60, NULL, NULL, NULL, 'Address line 1', NULL, 0, 0, 60, 1, 0, 1),
(8, 'Sage50cust', 'CuAddress2', 'ADDRESS_2', 6, 60, NULL, NULL, NULL, 'Address line 2', NULL, 0, 0, 70, 1, 0, 1),
(9, 'Sage50cust', 'CuAddress3', 'ADDRESS_3', 6, 60, NULL, NULL, NULL, 'Address line 3', NULL, 0, 0, 80, 1, 0, 1),
(10, 'Sage50cust', 'CuAddress4', 'ADDRESS_4', 6, 60, NULL, NULL, NULL, 'Address line 4', NULL, 0, 0, 90, 1, 0, 1),
(11, 'Sage50cust', 'CuAddress5', 'ADDRESS_5', 6, 60, NULL, NULL, NULL, 'Post code', NULL, 0, 0, 100, 1, 0, 1),
(15, 'Sage50cust', 'CuCountryCode', 'COUNTRY_CODE', 6, 2, 3, '50,CountryCode', NULL, 'Country code', NULL, 0, 0, 110, 1, 0, 1),
(12, 'Sage50cust', 'CuContact', 'CONTACT_NAME', 6, 30, NULL, NULL, NULL, 'Contact name', NULL, 0, 0, 120, 1, 0, 1),
(13, 'Sage50cust', 'CuTelephone', 'TELEPHONE', 6, 30, NULL, NULL, NULL, 'Telephone', NULL, 0, 0, 130, 1, 0, 1),
(16, 'Sage50cust', 'CuEmail', 'E_MAIL', 6, 255, NULL, NULL, NULL, 'E-mail address', NULL, 0, 0, 140, 1, 0, 1),
(903, 'Sage50cust', 'Defaults', NULL, 1, 0, NULL, NULL, NULL, 'Credit and defaults: left out of a new account, the accounts'' own defaults apply', NULL, 0, 0, 150, 1, 0, 0),
(30, 'Sage50cust', 'CuCreditLimit', 'CREDIT_LIMIT', 7, 0, NULL, NULL, NULL, 'Credit limit', NULL, 0, 0, 160, 1, 0, 1),
(31, 'Sage50cust', 'CuBalance', 'BALANCE', 7, 0, NULL, NULL, NULL, 'Balance', NULL, 1, 0, 170, 0, 0, 1),
(35, 'Sage50cust', 'CuDiscountRate', 'DISCOUNT_RATE', 3, 0, NULL, NULL, NULL, 'Discount %', NULL, 0, 0, 180, 1, 0, 1),
(36, 'Sage50cust', 'CuDiscountType', 'DISCOUNT_TYPE', 5, 0, NULL, NULL, NULL, 'Discount type', NULL, 0, 0, 190, 1, 0, 1),
(39, 'Sage50cust', 'CuDefNomCode', 'DEF_NOM_CODE', 6, 8, 3, '8,NomCode', NULL, 'Default nominal code', NULL, 0, 0, 200, 1, 0, 1),
(41, 'Sage50cust', 'CuDefTaxCode', 'DEF_TAX_CODE', 5, 0, 3, '6,TaxCode', NULL, 'Default tax code', NULL, 0, 0, 210, 1, 0, 1),
(43, 'Sage50cust', 'CuCurrency', 'CURRENCY', 5, 0, NULL, NULL, NULL, 'Currency', 'Currency number as listed in the accounts, 1 = base currency', 1, 0, 220, 1, 0, 1),
(44, 'Sage50cust', 'CuDepartment', 'DEPT_NUMBER', 5, 0, 3, '12,DeptCode', NULL, 'Department', NULL, 0, 0, 230, 1, 0, 1),
(56, 'Sage50cust', 'CuStatus', 'ACCOUNT_STATUS', 5, 0, 3, '0,StatusCode', NULL, 'Account status', NULL, 0, 0, 240, 1, 0, 1),
(60, 'Sage50cust', 'CuTermsAgreed', 'TERMS_AGREED_FLAG', 4, 0, NULL, NULL, NULL, 'Terms agreed', NULL, 0, 0, 250, 1, 0, 1),
(61, 'Sage50cust', 'CuPriceList', 'PRICE_LIST_REF', 6, 8, 3, '76,PriceListCode', NULL, 'Price list', NULL, 0, 0, 260, 1, 0, 1),
(69, 'Sage50cust', 'CuMemo', NULL, 8, 0, NULL, NULL, NULL, 'Memo', NULL, 1, 0, 270, 1, 0, 0);

-- Sage50supp: suppliers: import (SU), tag list (S), export supplier
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(901, 'Sage50supp', 'Account', NULL, 1, 0, NULL, NULL, NULL, 'Account details', NULL, 0, 0, 10, 1, 0, 0),
(1, 'Sage50supp', 'SuCode', 'ACCOUNT_REF', 6, 8, NULL, NULL, NULL, 'Account code', 'Account code, up to 8 characters: finds the account to update, or is the code of a new one', 0, 1, 20, 1, 0, 1),
(6, 'Sage50supp', 'SuName', 'NAME', 6, 60, NULL, NULL, NULL, 'Name', NULL, 1, 0, 30, 1, 0, 1),
(14, 'Sage50supp', 'SuVATNumber', 'VAT_REG_NUMBER', 6, 20, NULL, NULL, NULL, 'VAT registration number', NULL, 1, 0, 40, 1, 0, 1),
(902, 'Sage50supp', 'Address', NULL, 1, 0, NULL, NULL, NULL, 'Address and contact', NULL, 0, 0, 50, 1, 0, 0),
(7, 'Sage50supp', 'SuAddress1', 'ADDRESS_1', 6, 60, NULL, NULL, NULL, 'Address line 1', NULL, 0, 0, 60, 1, 0, 1),
(8, 'Sage50supp', 'SuAddress2', 'ADDRESS_2', 6, 60, NULL, NULL, NULL, 'Address line 2', NULL, 0, 0, 70, 1, 0, 1),
(9, 'Sage50supp', 'SuAddress3', 'ADDRESS_3', 6, 60, NULL, NULL, NULL, 'Address line 3', NULL, 0, 0, 80, 1, 0, 1),
(10, 'Sage50supp', 'SuAddress4', 'ADDRESS_4', 6, 60, NULL, NULL, NULL, 'Address line 4', NULL, 0, 0, 90, 1, 0, 1),
(11, 'Sage50supp', 'SuAddress5', 'ADDRESS_5', 6, 60, NULL, NULL, NULL, 'Post code', NULL, 0, 0, 100, 1, 0, 1),
(15, 'Sage50supp', 'SuCountryCode', 'COUNTRY_CODE', 6, 2, 3, '50,CountryCode', NULL, 'Country code', NULL, 0, 0, 110, 1, 0, 1),
(12, 'Sage50supp', 'SuContact', 'CONTACT_NAME', 6, 30, NULL, NULL, NULL, 'Contact name', NULL, 0, 0, 120, 1, 0, 1),
(13, 'Sage50supp', 'SuTelephone', 'TELEPHONE', 6, 30, NULL, NULL, NULL, 'Telephone', NULL, 0, 0, 130, 1, 0, 1),
(16, 'Sage50supp', 'SuEmail', 'E_MAIL', 6, 255, NULL, NULL, NULL, 'E-mail address', NULL, 0, 0, 140, 1, 0, 1),
(903, 'Sage50supp', 'Defaults', NULL, 1, 0, NULL, NULL, NULL, 'Credit and defaults: left out of a new account, the accounts'' own defaults apply', NULL, 0, 0, 150, 1, 0, 0),
(30, 'Sage50supp', 'SuCreditLimit', 'CREDIT_LIMIT', 7, 0, NULL, NULL, NULL, 'Credit limit', NULL, 0, 0, 160, 1, 0, 1),
(31, 'Sage50supp', 'SuBalance', 'BALANCE', 7, 0, NULL, NULL, NULL, 'Balance', NULL, 1, 0, 170, 0, 0, 1),
(35, 'Sage50supp', 'SuDiscountRate', 'DISCOUNT_RATE', 3, 0, NULL, NULL, NULL, 'Discount %', NULL, 0, 0, 180, 1, 0, 1),
(36, 'Sage50supp', 'SuDiscountType', 'DISCOUNT_TYPE', 5, 0, NULL, NULL, NULL, 'Discount type', NULL, 0, 0, 190, 1, 0, 1),
(39, 'Sage50supp', 'SuDefNomCode', 'DEF_NOM_CODE', 6, 8, 3, '8,NomCode', NULL, 'Default nominal code', NULL, 0, 0, 200, 1, 0, 1),
(41, 'Sage50supp', 'SuDefTaxCode', 'DEF_TAX_CODE', 5, 0, 3, '6,TaxCode', NULL, 'Default tax code', NULL, 0, 0, 210, 1, 0, 1),
(43, 'Sage50supp', 'SuCurrency', 'CURRENCY', 5, 0, NULL, NULL, NULL, 'Currency', 'Currency number as listed in the accounts, 1 = base currency', 1, 0, 220, 1, 0, 1),
(44, 'Sage50supp', 'SuDepartment', 'DEPT_NUMBER', 5, 0, 3, '12,DeptCode', NULL, 'Department', NULL, 0, 0, 230, 1, 0, 1),
(56, 'Sage50supp', 'SuStatus', 'ACCOUNT_STATUS', 5, 0, 3, '0,StatusCode', NULL, 'Account status', NULL, 0, 0, 240, 1, 0, 1),
(60, 'Sage50supp', 'SuTermsAgreed', 'TERMS_AGREED_FLAG', 4, 0, NULL, NULL, NULL, 'Terms agreed', NULL, 0, 0, 250, 1, 0, 1),
(69, 'Sage50supp', 'SuMemo', NULL, 8, 0, NULL, NULL, NULL, 'Memo', NULL, 1, 0, 260, 1, 0, 0);

-- Sage50prod: products: import (PR), export product and productlevel
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50prod', 'PrCode', 'STOCK_CODE', 6, 30, NULL, NULL, NULL, 'Product code', 'Product code, up to 30 characters', 0, 1, 10, 1, 0, 1),
(6, 'Sage50prod', 'PrDescription', 'DESCRIPTION', 6, 60, NULL, NULL, NULL, 'Description', NULL, 1, 0, 20, 1, 0, 1),
(10, 'Sage50prod', 'PrCategory', 'STOCK_CAT', 5, 0, 3, '29,ProdCatCode', NULL, 'Product category', NULL, 0, 0, 30, 1, 0, 1),
(11, 'Sage50prod', 'PrUnitOfSale', 'UNIT_OF_SALE', 6, 8, NULL, NULL, NULL, 'Unit of sale', NULL, 0, 0, 40, 1, 0, 1),
(20, 'Sage50prod', 'PrSalesPrice', 'SALES_PRICE', 7, 0, NULL, NULL, NULL, 'Sales price', NULL, 0, 0, 50, 1, 0, 1),
(21, 'Sage50prod', 'PrCostPrice', 'LAST_PURCHASE_PRICE', 7, 0, NULL, NULL, NULL, 'Last cost price', NULL, 0, 0, 60, 1, 0, 1),
(30, 'Sage50prod', 'PrNomCode', 'NOMINAL_CODE', 6, 8, 3, '8,NomCode', NULL, 'Sales nominal code', NULL, 0, 0, 70, 1, 0, 1),
(31, 'Sage50prod', 'PrPurchaseNomCode', 'PURCHASE_NOMINAL_CODE', 6, 8, 3, '8,NomCode', NULL, 'Purchase nominal code', NULL, 0, 0, 80, 1, 0, 1),
(-9, 'Sage50prod', 'PrTaxCode', 'TAX_CODE', 5, 0, 3, '6,TaxCode', NULL, 'Tax code', NULL, 1, 0, 90, 1, 0, 1),
(32, 'Sage50prod', 'PrDepartment', 'DEPT_NUMBER', 5, 0, 3, '12,DeptCode', NULL, 'Department', NULL, 0, 0, 100, 1, 0, 1),
(33, 'Sage50prod', 'PrSupplier', 'SUPPLIER_REF', 6, 8, 3, '53,SupplierCode', NULL, 'Supplier account', NULL, 0, 0, 110, 1, 0, 1),
(40, 'Sage50prod', 'PrQtyInStock', 'QTY_IN_STOCK', 3, 0, NULL, NULL, NULL, 'Quantity in stock', NULL, 1, 0, 120, 0, 0, 1),
(41, 'Sage50prod', 'PrQtyAllocated', 'QTY_ALLOCATED', 3, 0, NULL, NULL, NULL, 'Quantity allocated', NULL, 1, 0, 130, 0, 0, 1),
(42, 'Sage50prod', 'PrQtyOnOrder', 'QTY_ON_ORDER', 3, 0, NULL, NULL, NULL, 'Quantity on order', NULL, 1, 0, 140, 0, 0, 1),
(52, 'Sage50prod', 'PrMemo', NULL, 8, 0, NULL, NULL, NULL, 'Memo', NULL, 1, 0, 150, 1, 0, 0);

-- Sage50proj: projects: import (PJ), export project; SQLName_ is the project field name acc.job.SetFieldByName/GetFieldByName take
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50proj', 'PjCode', 'Reference', 6, 12, NULL, NULL, NULL, 'Project reference', 'Project reference, up to 12 characters', 0, 1, 10, 1, 0, 1),
(2, 'Sage50proj', 'PjName', 'Name', 6, 60, NULL, NULL, NULL, 'Name', NULL, 0, 0, 20, 1, 0, 1),
(3, 'Sage50proj', 'PjDescription', 'Description', 6, 60, NULL, NULL, NULL, 'Description', NULL, 0, 0, 30, 1, 0, 1),
(4, 'Sage50proj', 'PjStatus', 'Status', 6, 8, 3, '0,ProjStatus', NULL, 'Project status', NULL, 0, 0, 40, 1, 0, 1),
(5, 'Sage50proj', 'PjCustomer', 'Customer', 6, 8, 3, '66,CustCode', NULL, 'Customer account', NULL, 0, 0, 50, 1, 0, 1),
(6, 'Sage50proj', 'PjStartDate', 'StartDate', 2, 0, NULL, NULL, NULL, 'Start date', NULL, 0, 0, 60, 1, 0, 1),
(7, 'Sage50proj', 'PjEndDate', 'EndDate', 2, 0, NULL, NULL, NULL, 'End date', NULL, 0, 0, 70, 1, 0, 1),
(8, 'Sage50proj', 'PjOrderNumber', 'OrderNumber', 6, 30, NULL, NULL, NULL, 'Order number', NULL, 0, 0, 80, 1, 0, 1),
(9, 'Sage50proj', 'PjContact', 'Contact', 6, 30, NULL, NULL, NULL, 'Contact', NULL, 0, 0, 90, 1, 0, 1),
(10, 'Sage50proj', 'PjTelephone', 'Telehpone', 6, 30, NULL, NULL, NULL, 'Telephone', NULL, 0, 0, 100, 1, 0, 1),
(11, 'Sage50proj', 'PjEMail', 'EMail', 6, 255, NULL, NULL, NULL, 'E-mail address', NULL, 0, 0, 110, 1, 0, 1),
(12, 'Sage50proj', 'PjPriceQuoted', 'PriceQuoted', 7, 0, NULL, NULL, NULL, 'Price quoted', NULL, 0, 0, 120, 1, 0, 1),
(13, 'Sage50proj', 'PjTotalBudget', 'TotalBudget', 7, 0, NULL, NULL, NULL, 'Total budget', NULL, 0, 0, 130, 1, 0, 1),
(20, 'Sage50proj', 'PjTotalBilled', 'TotalBilled', 7, 0, NULL, NULL, NULL, 'Total billed', NULL, 0, 0, 140, 0, 0, 1),
(21, 'Sage50proj', 'PjTotalCost', 'TotalCost', 7, 0, NULL, NULL, NULL, 'Total cost', NULL, 0, 0, 150, 0, 0, 1),
(22, 'Sage50proj', 'PjProfitToDate', 'ProfitToDate', 7, 0, NULL, NULL, NULL, 'Profit to date', NULL, 0, 0, 160, 0, 0, 1);

-- Sage50priceList: price lists: export priceLists (PlType is written by exportSage50 itself)
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50priceList', 'PlRef', 'REFERENCE', 6, 8, NULL, NULL, NULL, 'Price list reference', NULL, 0, 1, 10, 0, 0, 1),
(2, 'Sage50priceList', 'PlName', 'NAME', 6, 60, NULL, NULL, NULL, 'Name', NULL, 0, 0, 20, 0, 0, 1),
(3, 'Sage50priceList', 'PlCurrency', 'CURRENCY', 5, 0, NULL, NULL, NULL, 'Currency number', NULL, 0, 0, 30, 0, 0, 1),
(4, 'Sage50priceList', 'PlType', 'TYPE', 6, 20, NULL, NULL, NULL, 'Price List, Customer Special or Suplier Price', NULL, 0, 0, 40, 0, 0, 1);

-- Sage50priceListPrice: prices: export prices (PpPriceList, PpCalcMethod, PpDiscType are written by exportSage50 itself)
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50priceListPrice', 'PpPriceList', 'EXT_REF', 6, 8, NULL, NULL, NULL, 'Price list, customer or supplier the price belongs to', NULL, 0, 0, 10, 0, 0, 1),
(2, 'Sage50priceListPrice', 'PpStockCode', 'STOCK_CODE', 6, 30, NULL, NULL, NULL, 'Product code', NULL, 0, 0, 20, 0, 0, 1),
(3, 'Sage50priceListPrice', 'PpCalcMethod', 'TYPE', 6, 20, NULL, NULL, NULL, 'Price List, Customer Special or Suplier Price', NULL, 0, 0, 30, 0, 0, 1),
(4, 'Sage50priceListPrice', 'PpDiscType', 'DISCOUNT_TYPE', 6, 20, NULL, NULL, NULL, 'How the price is worked out (Fixed Price, Disc%, Markup%Cost ...)', NULL, 0, 0, 40, 0, 0, 1),
(5, 'Sage50priceListPrice', 'PpValue', 'VALUE', 7, 0, NULL, NULL, NULL, 'Price, discount or mark-up, as PpDiscType says', NULL, 0, 0, 50, 0, 0, 1);

-- Sage50Trans: invoices, credits, orders, receipts: import (TH, TL), tag list (T)
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50Trans', 'THTransType', 'TYPE', 6, 4, NULL, NULL, NULL, 'Transaction type', 'Transaction type, e.g. SI invoice, SC credit, SR receipt, SOR sales order, SQU quote, PI, PC on the purchase side', 0, 0, 10, 1, -1, 0),
(2, 'Sage50Trans', 'THAccCode', 'ACCOUNT_REF', 6, 8, NULL, NULL, NULL, 'Account code', 'Customer account (sales side) or supplier account (purchase side)', 0, 0, 20, 1, -1, 0),
(3, 'Sage50Trans', 'THTransDate', 'DATE', 2, 0, NULL, NULL, NULL, 'Date', 'Transaction date: today when left out', 0, 0, 30, 1, -1, 0),
(4, 'Sage50Trans', 'THDueDate', 'DATE_DUE', 2, 0, NULL, NULL, NULL, 'Due date', 'Due date; on an order, the delivery date', 0, 0, 40, 1, -1, 0),
(5, 'Sage50Trans', 'THCustRef', 'INV_REF', 6, 30, NULL, NULL, NULL, 'Customer reference', 'Customer''s reference: a receipt is matched to its invoice by it', 0, 0, 50, 1, -1, 0),
(6, 'Sage50Trans', 'THOrderNo', 'ORDER_NUMBER', 6, 30, NULL, NULL, NULL, 'Order number', 'Order number: a receipt without THCustRef is matched by it', 0, 0, 60, 1, -1, 0),
(7, 'Sage50Trans', 'THProject', 'PROJECT_REF', 6, 12, 3, '0,ProjectCode', NULL, 'Project', NULL, 0, 0, 70, 1, -1, 0),
(8, 'Sage50Trans', 'THCostCode', 'COST_CODE', 6, 8, 3, '0,ProjectCostCode', NULL, 'Project cost code', NULL, 0, 0, 80, 1, -1, 0),
(9, 'Sage50Trans', 'THCurrency', 'CURRENCY', 5, 0, NULL, NULL, NULL, 'Currency', 'Currency number, 1 = base currency: the account''s currency when left out', 0, 0, 90, 1, -1, 0),
(10, 'Sage50Trans', 'THCurExch', 'FOREIGN_RATE', 3, 0, NULL, NULL, NULL, 'Exchange rate', 'Exchange rate, unless the switch UseSystemExhangeRate takes the accounts'' rate', 0, 0, 100, 1, -1, 0),
(11, 'Sage50Trans', 'THNetDiscount', 'NET_DISCOUNT', 7, 0, NULL, NULL, NULL, 'Net value discount', NULL, 0, 0, 110, 1, -1, 0),
(12, 'Sage50Trans', 'THNetDiscDesc', 'NET_DISCOUNT_DESC', 6, 60, NULL, NULL, NULL, 'Net value discount description', NULL, 0, 0, 120, 1, -1, 0),
(901, 'Sage50Trans', 'Carriage', NULL, 1, 0, NULL, NULL, NULL, 'Carriage, customers only', NULL, 0, 0, 130, 1, -1, 0),
(13, 'Sage50Trans', 'THCarrNet', 'CARR_NET', 7, 0, NULL, NULL, NULL, 'Carriage net', NULL, 0, 0, 140, 1, -1, 0),
(14, 'Sage50Trans', 'THCarrNomCode', 'CARR_NOM_CODE', 6, 8, 3, '8,Nom', NULL, 'Carriage nominal code', NULL, 0, 0, 150, 1, -1, 0),
(15, 'Sage50Trans', 'THCarrTaxCode', 'CARR_TAX_CODE', 5, 0, 3, '6,Tax', NULL, 'Carriage tax code', NULL, 0, 0, 160, 1, -1, 0),
(16, 'Sage50Trans', 'THCarrTax', 'CARR_TAX', 7, 0, NULL, NULL, NULL, 'Carriage tax', 'Carriage tax: worked out from the tax code when left out', 0, 0, 170, 1, -1, 0),
(17, 'Sage50Trans', 'THCarrDepartment', 'CARR_DEPT_NUMBER', 5, 0, 3, '12,DEP', NULL, 'Carriage department', NULL, 0, 0, 180, 1, -1, 0),
(902, 'Sage50Trans', 'Payment', NULL, 1, 0, NULL, NULL, NULL, 'Payment with the transaction, sales side only', NULL, 0, 0, 190, 1, -1, 0),
(18, 'Sage50Trans', 'THPayAmt', 'PAYMENT_AMOUNT', 7, 0, NULL, NULL, NULL, 'Amount paid', NULL, 0, 0, 200, 1, -1, 0),
(19, 'Sage50Trans', 'THPayType', 'PAYMENT_TYPE', 6, 2, 2, 'PayType,SR,Allocate payment to invoice,SA,Payment on account,PA,Purchase payment on account', NULL, 'Payment type', NULL, 0, 0, 210, 1, -1, 0),
(20, 'Sage50Trans', 'THPayRef', 'PAYMENT_REF', 6, 30, NULL, NULL, NULL, 'Payment reference', NULL, 0, 0, 220, 1, -1, 0),
(21, 'Sage50Trans', 'THPayNom', 'BANK_CODE', 6, 8, 3, '8,Nom', NULL, 'Bank nominal code', NULL, 0, 0, 230, 1, -1, 0),
(101, 'Sage50Trans', 'TLProduct', 'STOCK_CODE', 6, 30, 3, '34,ProdCodeNoDesc', NULL, 'Product code', NULL, 0, 0, 240, 1, 0, 0),
(102, 'Sage50Trans', 'TLDesc', 'DESCRIPTION', 6, 60, NULL, NULL, NULL, 'Description', 'Description: the product''s own unless the switch TLReadStockDescriptionFromXML is on', 0, 0, 250, 1, 0, 0),
(103, 'Sage50Trans', 'TLQty', 'QTY_ORDER', 3, 0, NULL, NULL, NULL, 'Quantity', NULL, 0, 0, 260, 1, 0, 0),
(104, 'Sage50Trans', 'TLUnitPrice', 'UNIT_PRICE', 7, 0, NULL, NULL, NULL, 'Unit price', 'Unit price: the product''s price when left out', 0, 0, 270, 1, 0, 0),
(105, 'Sage50Trans', 'TLTotIncluOfTax', 'GROSS_AMOUNT', 7, 0, NULL, NULL, NULL, 'Line total including tax', 'Line total including tax, in place of a unit price', 0, 0, 280, 1, 0, 0),
(106, 'Sage50Trans', 'TLNomCode', 'NOMINAL_CODE', 6, 8, 3, '8,Nom', NULL, 'Nominal code', NULL, 0, 0, 290, 1, 0, 0),
(107, 'Sage50Trans', 'TLTaxCode', 'TAX_CODE', 5, 0, 3, '6,Tax', NULL, 'Tax code', NULL, 0, 0, 300, 1, 0, 0),
(108, 'Sage50Trans', 'TLTaxManAmount', 'TAX_AMOUNT', 7, 0, NULL, NULL, NULL, 'Tax per unit, set by hand', NULL, 0, 0, 310, 1, 0, 0),
(109, 'Sage50Trans', 'TLTaxManTotAmount', 'TAX_AMOUNT', 7, 0, NULL, NULL, NULL, 'Tax for the line, set by hand', NULL, 0, 0, 320, 1, 0, 0),
(110, 'Sage50Trans', 'TLDiscValue', 'DISCOUNT_AMOUNT', 7, 0, NULL, NULL, NULL, 'Discount value per unit', NULL, 0, 0, 330, 1, 0, 0),
(111, 'Sage50Trans', 'TLDiscTotValue', 'DISCOUNT_AMOUNT', 7, 0, NULL, NULL, NULL, 'Discount value for the line', NULL, 0, 0, 340, 1, 0, 0),
(112, 'Sage50Trans', 'TLDiscPerc', 'DISCOUNT_RATE', 3, 0, NULL, NULL, NULL, 'Discount %', NULL, 0, 0, 350, 1, 0, 0),
(113, 'Sage50Trans', 'TLDepartment', 'DEPT_NUMBER', 5, 0, 3, '12,DEP', NULL, 'Department', NULL, 0, 0, 360, 1, 0, 0),
(114, 'Sage50Trans', 'TLProject', 'PROJECT_REF', 6, 12, 3, '0,ProjectCode', NULL, 'Project: the header''s when left out', NULL, 0, 0, 370, 1, 0, 0),
(115, 'Sage50Trans', 'TLCostCode', 'COST_CODE', 6, 8, 3, '0,ProjectCostCode', NULL, 'Project cost code: the header''s when left out', NULL, 0, 0, 380, 1, 0, 0),
(116, 'Sage50Trans', 'TLDueDate', 'DUE_DATE', 2, 0, NULL, NULL, NULL, 'Due date', NULL, 0, 0, 390, 1, 0, 0),
(117, 'Sage50Trans', 'TLComment1', 'COMMENT_1', 6, 60, NULL, NULL, NULL, 'Comment 1', NULL, 0, 0, 400, 1, 0, 0),
(118, 'Sage50Trans', 'TLComment2', 'COMMENT_2', 6, 60, NULL, NULL, NULL, 'Comment 2', NULL, 0, 0, 410, 1, 0, 0),
(119, 'Sage50Trans', 'TLJobRef', 'JOB_REFERENCE', 6, 30, NULL, NULL, NULL, 'Job reference', NULL, 0, 0, 420, 1, 0, 0),
(120, 'Sage50Trans', 'TLOrdRefTxt', 'EXT_ORDER_REF', 6, 30, NULL, NULL, NULL, 'Order reference', NULL, 0, 0, 430, 1, 0, 0),
(121, 'Sage50Trans', 'TLOrdRefNo', 'EXT_ORDER_LINE_REF', 6, 30, NULL, NULL, NULL, 'Order line reference', NULL, 0, 0, 440, 1, 0, 0),
(122, 'Sage50Trans', 'TLLineInfo', 'LINE_INFORMATION', 6, 60, NULL, NULL, NULL, 'Line information', NULL, 0, 0, 450, 1, 0, 0),
(123, 'Sage50Trans', 'TLDonFund', 'FUND_ID', 5, 0, NULL, NULL, NULL, 'Donation fund (charity module only)', NULL, 0, 0, 460, 1, 0, 0);

-- Sage50TransNom: nominal journals: import (TH, TL), tag list (N)
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50TransNom', 'THTransDate', 'DATE', 2, 0, NULL, NULL, NULL, 'Date', 'Journal date: today when left out', 0, 0, 10, 1, -1, 0),
(2, 'Sage50TransNom', 'THTranRef', 'REFERENCE', 6, 30, NULL, NULL, NULL, 'Reference', NULL, 0, 0, 20, 1, -1, 0),
(101, 'Sage50TransNom', 'TLNomCode', 'NOMINAL_CODE', 6, 8, 3, '8,Nom', NULL, 'Nominal code', NULL, 0, 0, 30, 1, 0, 0),
(102, 'Sage50TransNom', 'TLDetails', 'DETAILS', 6, 60, NULL, NULL, NULL, 'Details', NULL, 0, 0, 40, 1, 0, 0),
(103, 'Sage50TransNom', 'TLNetAmount', 'NET_AMOUNT', 7, 0, NULL, NULL, NULL, 'Amount', 'Amount: debit positive, credit negative', 0, 0, 50, 1, 0, 0),
(104, 'Sage50TransNom', 'TLTaxCode', 'TAX_CODE', 5, 0, 3, '6,Tax', NULL, 'Tax code', NULL, 0, 0, 60, 1, 0, 0),
(105, 'Sage50TransNom', 'TLDepartment', 'DEPT_NUMBER', 5, 0, 3, '12,DEP', NULL, 'Department', NULL, 0, 0, 70, 1, 0, 0),
(106, 'Sage50TransNom', 'TLProject', 'PROJECT_REF', 6, 12, 3, '0,ProjectCode', NULL, 'Project', NULL, 0, 0, 80, 1, 0, 0),
(107, 'Sage50TransNom', 'TLCostCode', 'COST_CODE', 6, 8, 3, '0,ProjectCostCode', NULL, 'Project cost code', NULL, 0, 0, 90, 1, 0, 0);

-- Sage50TransAdj: stock adjustments: import (TH, TL), tag list (A)
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50TransAdj', 'THAdjType', 'TYPE', 6, 2, 2, 'AdjType,AI,Adj IN,AO,Adj OUT,GI,Goods IN,GO,Goods OUT,MI,Move IN,MO,Move OUT,GR,Goods Return,DI,Damages IN,DO,Damages OUT,WO,Write Off', NULL, 'Movement type', NULL, 0, 0, 10, 1, -1, 0),
(2, 'Sage50TransAdj', 'THTransDate', 'DATE', 2, 0, NULL, NULL, NULL, 'Date', 'Movement date: today when left out', 0, 0, 20, 1, -1, 0),
(3, 'Sage50TransAdj', 'THTranRef', 'REFERENCE', 6, 30, NULL, NULL, NULL, 'Reference', NULL, 0, 0, 30, 1, -1, 0),
(4, 'Sage50TransAdj', 'THProject', 'PROJECT_REF', 6, 12, 3, '0,ProjectCode', NULL, 'Project', NULL, 0, 0, 40, 1, -1, 0),
(5, 'Sage50TransAdj', 'THCostCode', 'COST_CODE', 6, 8, 3, '0,ProjectCostCode', NULL, 'Project cost code', NULL, 0, 0, 50, 1, -1, 0),
(101, 'Sage50TransAdj', 'TLProduct', 'STOCK_CODE', 6, 30, 3, '34,ProdCodeNoDesc', NULL, 'Product code', NULL, 0, 0, 60, 1, 0, 0),
(102, 'Sage50TransAdj', 'TLDetails', 'DETAILS', 6, 60, NULL, NULL, NULL, 'Details: the product''s description when left out', NULL, 0, 0, 70, 1, 0, 0),
(103, 'Sage50TransAdj', 'TLQty', 'QUANTITY', 3, 0, NULL, NULL, NULL, 'Quantity', NULL, 0, 0, 80, 1, 0, 0),
(104, 'Sage50TransAdj', 'TLCostPrice', 'COST_PRICE', 7, 0, NULL, NULL, NULL, 'Cost price: the product''s average cost when left out', NULL, 0, 0, 90, 1, 0, 0),
(105, 'Sage50TransAdj', 'TLSalesPrice', 'SALES_PRICE', 7, 0, NULL, NULL, NULL, 'Sales price: the product''s price when left out', NULL, 0, 0, 100, 1, 0, 0),
(106, 'Sage50TransAdj', 'TLTransRef', 'ISP_REFERENCE', 5, 0, NULL, NULL, NULL, 'Transaction number the movement belongs to', NULL, 0, 0, 110, 1, 0, 0),
(107, 'Sage50TransAdj', 'TLTransRefType', 'ARTEFACT_TYPE', 5, 0, NULL, NULL, NULL, 'Type of that transaction', NULL, 0, 0, 120, 1, 0, 0),
(108, 'Sage50TransAdj', 'TLProject', 'PROJECT_REF', 6, 12, 3, '0,ProjectCode', NULL, 'Project: the header''s when left out', NULL, 0, 0, 130, 1, 0, 0),
(109, 'Sage50TransAdj', 'TLCostCode', 'COST_CODE', 6, 8, 3, '0,ProjectCostCode', NULL, 'Project cost code: the header''s when left out', NULL, 0, 0, 140, 1, 0, 0);

-- Sage200Trans: transactions for 200STD/200EXT: tag list (T) only; no data object here, so no SQLName_
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage200Trans', 'THTransType', NULL, 6, 4, NULL, NULL, NULL, 'Transaction type', 'Transaction type, e.g. SI invoice, SC credit, SOR sales order, SQU quote, PI, PC, POR', 0, 0, 10, 1, -1, 0),
(2, 'Sage200Trans', 'THAccCode', NULL, 6, 8, NULL, NULL, NULL, 'Account code', 'Customer account (sales side) or supplier account (purchase side)', 0, 0, 20, 1, -1, 0),
(3, 'Sage200Trans', 'THTransDate', NULL, 2, 0, NULL, NULL, NULL, 'Date', NULL, 0, 0, 30, 1, -1, 0),
(4, 'Sage200Trans', 'THDueDate', NULL, 2, 0, NULL, NULL, NULL, 'Due date; on an order, the delivery date', NULL, 0, 0, 40, 1, -1, 0),
(5, 'Sage200Trans', 'THCustRef', NULL, 6, 30, NULL, NULL, NULL, 'Customer reference', NULL, 0, 0, 50, 1, -1, 0),
(6, 'Sage200Trans', 'THOrderNo', NULL, 6, 30, NULL, NULL, NULL, 'Order number', NULL, 0, 0, 60, 1, -1, 0),
(7, 'Sage200Trans', 'THCurrency', NULL, 6, 3, 3, '10,Cur', NULL, 'Currency', NULL, 0, 0, 70, 1, -1, 0),
(8, 'Sage200Trans', 'THCurExch', NULL, 3, 0, NULL, NULL, NULL, 'Exchange rate', NULL, 0, 0, 80, 1, -1, 0),
(101, 'Sage200Trans', 'TLProduct', NULL, 6, 30, 3, '34,ProdCodeNoDesc', NULL, 'Product code', NULL, 0, 0, 90, 1, 0, 0),
(102, 'Sage200Trans', 'TLDesc', NULL, 6, 60, NULL, NULL, NULL, 'Description', NULL, 0, 0, 100, 1, 0, 0),
(103, 'Sage200Trans', 'TLLocation', NULL, 6, 30, 3, '0,Loc', NULL, 'Warehouse', NULL, 0, 0, 110, 1, 0, 0),
(104, 'Sage200Trans', 'TLQty', NULL, 3, 0, NULL, NULL, NULL, 'Quantity', NULL, 0, 0, 120, 1, 0, 0),
(105, 'Sage200Trans', 'TLUnitPrice', NULL, 7, 0, NULL, NULL, NULL, 'Unit price', NULL, 0, 0, 130, 1, 0, 0),
(106, 'Sage200Trans', 'TLNomCode', NULL, 6, 30, 3, '8,Nom', NULL, 'Nominal code', NULL, 0, 0, 140, 1, 0, 0),
(107, 'Sage200Trans', 'TLTaxCode', NULL, 5, 0, 3, '6,Tax', NULL, 'Tax code', NULL, 0, 0, 150, 1, 0, 0),
(108, 'Sage200Trans', 'TLProject', NULL, 6, 30, 3, '0,ProjectCode', NULL, 'Project', NULL, 0, 0, 160, 1, 0, 0),
(109, 'Sage200Trans', 'TLCostCode', NULL, 6, 30, 3, '0,ProjectCostCode', NULL, 'Project cost code', NULL, 0, 0, 170, 1, 0, 0);

-- Sage200TransAdj: stock adjustments for 200STD/200EXT: tag list (A) only; no SQLName_
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage200TransAdj', 'THAdjType', NULL, 6, 2, NULL, NULL, NULL, 'Movement type', 'Movement type, e.g. AI adjustment in, AO adjustment out', 0, 0, 10, 1, -1, 0),
(2, 'Sage200TransAdj', 'THTransDate', NULL, 2, 0, NULL, NULL, NULL, 'Date', NULL, 0, 0, 20, 1, -1, 0),
(3, 'Sage200TransAdj', 'THTranRef', NULL, 6, 30, NULL, NULL, NULL, 'Reference', NULL, 0, 0, 30, 1, -1, 0),
(101, 'Sage200TransAdj', 'TLProduct', NULL, 6, 30, 3, '34,ProdCodeNoDesc', NULL, 'Product code', NULL, 0, 0, 40, 1, 0, 0),
(102, 'Sage200TransAdj', 'TLLocation', NULL, 6, 30, 3, '0,AdjTLLoc', NULL, 'Warehouse', NULL, 0, 0, 50, 1, 0, 0),
(103, 'Sage200TransAdj', 'TLQty', NULL, 3, 0, NULL, NULL, NULL, 'Quantity', NULL, 0, 0, 60, 1, 0, 0),
(104, 'Sage200TransAdj', 'TLCostPrice', NULL, 7, 0, NULL, NULL, NULL, 'Cost price', NULL, 0, 0, 70, 1, 0, 0),
(105, 'Sage200TransAdj', 'TLDetails', NULL, 6, 60, NULL, NULL, NULL, 'Details', NULL, 0, 0, 80, 1, 0, 0);

-- Sage50XMLTransHeader, Sage50XMLTransSplit: the audit trail's headers (HeaderData) and splits (SplitData): export transHist,
-- transHistSplit; the names without SQLName_ are the columns exportSage50 writes itself
INSERT INTO tags (TagID, TypeCode, PostransName, SQLName_, DataTypeID, TextLen, ConID_, ConversionList_, DefaultValue_, Description_, XMLNote, ProcessManuallyImport, Eof, DisplayOrder, XML, HeaderTab, XMLExport1) VALUES
(1, 'Sage50XMLTransHeader', 'headerUniqueID', NULL, 5, 0, NULL, NULL, NULL, 'Unique id: the first split''s number, joins the lines', NULL, 0, 1, 10, 0, 0, 1),
(2, 'Sage50XMLTransHeader', 'TYPE', NULL, 6, 4, NULL, NULL, NULL, 'Transaction type (SI, SC, SR, PI, JD ...)', NULL, 0, 0, 20, 0, 0, 1),
(3, 'Sage50XMLTransHeader', 'transNumber', NULL, 6, 20, NULL, NULL, NULL, 'Type and number, e.g. SI12', NULL, 0, 0, 30, 0, 0, 1),
(4, 'Sage50XMLTransHeader', 'THAccCode', 'ACCOUNT_REF', 6, 8, NULL, NULL, NULL, 'Account code', NULL, 0, 0, 40, 0, 0, 1),
(5, 'Sage50XMLTransHeader', 'THTransDate', 'DATE', 2, 0, NULL, NULL, NULL, 'Date', NULL, 0, 0, 50, 0, 0, 1),
(6, 'Sage50XMLTransHeader', 'THPostedDate', 'POSTED_DATE', 2, 0, NULL, NULL, NULL, 'Date posted', NULL, 0, 0, 60, 0, 0, 1),
(7, 'Sage50XMLTransHeader', 'THDueDate', 'DATE_DUE', 2, 0, NULL, NULL, NULL, 'Due date', NULL, 0, 0, 70, 0, 0, 1),
(8, 'Sage50XMLTransHeader', 'THCustRef', 'INV_REF', 6, 30, NULL, NULL, NULL, 'Reference', NULL, 0, 0, 80, 0, 0, 1),
(9, 'Sage50XMLTransHeader', 'THDetails', 'DETAILS', 6, 60, NULL, NULL, NULL, 'Details', NULL, 0, 0, 90, 0, 0, 1),
(10, 'Sage50XMLTransHeader', 'THNetAmount', 'Net_Amount', 7, 0, NULL, NULL, NULL, 'Net amount', NULL, 0, 0, 100, 0, 0, 1),
(11, 'Sage50XMLTransHeader', 'THTaxAmount', 'Tax_Amount', 7, 0, NULL, NULL, NULL, 'Tax amount', NULL, 0, 0, 110, 0, 0, 1),
(12, 'Sage50XMLTransHeader', 'THAmountPaid', 'Amount_Paid', 7, 0, NULL, NULL, NULL, 'Amount paid', NULL, 0, 0, 120, 0, 0, 1),
(13, 'Sage50XMLTransHeader', 'outstanding', NULL, 7, 0, NULL, NULL, NULL, 'Outstanding: net plus tax less paid', NULL, 0, 0, 130, 0, 0, 1),
(14, 'Sage50XMLTransHeader', 'transOutstanding', NULL, 5, 0, NULL, NULL, NULL, '1 when anything is outstanding, else 0', NULL, 0, 0, 140, 0, 0, 1),
(15, 'Sage50XMLTransHeader', 'recordNumber', NULL, 5, 0, NULL, NULL, NULL, 'Header record number', NULL, 0, 0, 150, 0, 0, 1),
(1, 'Sage50XMLTransSplit', 'uniqueID', NULL, 5, 0, NULL, NULL, NULL, 'Unique id: the split''s number', NULL, 0, 1, 10, 0, 0, 1),
(2, 'Sage50XMLTransSplit', 'headerUniqueID', NULL, 5, 0, NULL, NULL, NULL, 'The header''s unique id', NULL, 0, 0, 20, 0, 0, 1),
(3, 'Sage50XMLTransSplit', 'invoiceNumber', NULL, 6, 20, NULL, NULL, NULL, 'The header''s type and number', NULL, 0, 0, 30, 0, 0, 1),
(4, 'Sage50XMLTransSplit', 'TLTransDate', 'DATE', 2, 0, NULL, NULL, NULL, 'Date', NULL, 0, 0, 40, 0, 0, 1),
(5, 'Sage50XMLTransSplit', 'TLNomCode', 'NOMINAL_CODE', 6, 8, NULL, NULL, NULL, 'Nominal code', NULL, 0, 0, 50, 0, 0, 1),
(6, 'Sage50XMLTransSplit', 'TLDetails', 'DETAILS', 6, 60, NULL, NULL, NULL, 'Details', NULL, 0, 0, 60, 0, 0, 1),
(7, 'Sage50XMLTransSplit', 'TLNetAmount', 'NET_AMOUNT', 7, 0, NULL, NULL, NULL, 'Net amount', NULL, 0, 0, 70, 0, 0, 1),
(8, 'Sage50XMLTransSplit', 'TLTaxAmount', 'TAX_AMOUNT', 7, 0, NULL, NULL, NULL, 'Tax amount', NULL, 0, 0, 80, 0, 0, 1),
(9, 'Sage50XMLTransSplit', 'TLTaxCode', 'TAX_CODE', 5, 0, NULL, NULL, NULL, 'Tax code', NULL, 0, 0, 90, 0, 0, 1),
(10, 'Sage50XMLTransSplit', 'TLDepartment', 'DEPT_NUMBER', 5, 0, NULL, NULL, NULL, 'Department', NULL, 0, 0, 100, 0, 0, 1);

-- [XML API Export]: one row per table code that exportSage50 handles, for AccountsAppID 50.
INSERT INTO [XML API Export] (PkID, codename, [Order], Hidden, ExportTagNo, Free, indent, title, Options, LinkToTagsTable, DefaultColumns, ConditionColumns, ConditionValues, comment) VALUES
('50', 'currency',     10, 0, 0, 0, 0, 'Currencies',           '',   NULL, NULL, NULL, NULL, 'Every currency: number, code, name and exchange rate.'),
('50', 'tax',          20, 0, 0, 0, 0, 'Tax Codes',            '',   NULL, NULL, NULL, NULL, 'Every tax code in use with its rate and description.'),
('50', 'country',      30, 0, 0, 0, 0, 'Countries',            '',   NULL, NULL, NULL, NULL, 'Country codes and names.'),
('50', 'nominal',      40, 0, 0, 0, 0, 'Nominal Accounts',     '',   NULL, NULL, NULL, NULL, 'The chart of accounts.'),
('50', 'department',   50, 0, 0, 0, 0, 'Departments',          '',   NULL, NULL, NULL, NULL, 'Department numbers and names.'),
('50', 'customer',     60, 0, 1, 0, 0, 'Customers',            'CF', 'Sage50cust', 'CuCode,CuName,CuAddress1,CuAddress2,CuAddress3,CuAddress4,CuAddress5,CuContact,CuTelephone,CuEmail,CuBalance,CuCreditLimit,CuPriceList', 'CuCode,CuName,CuCountryCode,CuPriceList', 'equal,begins with,not equal,in', 'Customer accounts, deleted ones left out.<br>Transactions exported later keep to the customers written here.'),
('50', 'supplier',     70, 0, 1, 0, 0, 'Suppliers',            'CF', 'Sage50supp', 'SuCode,SuName,SuAddress1,SuAddress2,SuAddress3,SuAddress4,SuAddress5,SuContact,SuTelephone,SuEmail,SuBalance,SuCreditLimit', 'SuCode,SuName,SuCountryCode', 'equal,begins with,not equal,in', 'Supplier accounts, deleted ones left out.<br>Transactions exported later keep to the suppliers written here.'),
('50', 'priceLists',   80, 0, 1, 0, 0, 'Price Lists',          'C',  'Sage50priceList', 'PlRef,PlName,PlCurrency,PlType', NULL, NULL, 'Price lists.'),
('50', 'prices',       90, 0, 1, 0, 1, 'Prices',               'C',  'Sage50priceListPrice', 'PpPriceList,PpStockCode,PpCalcMethod,PpDiscType,PpValue', NULL, NULL, 'Prices of the price lists, customers and suppliers exported before.'),
('50', 'product',     100, 0, 1, 0, 0, 'Products',             'CF', 'Sage50prod', 'PrCode,PrDescription,PrCategory,PrUnitOfSale,PrSalesPrice,PrTaxCode', 'PrCode,PrCategory,PrSupplier', 'equal,begins with,not equal,in', 'Products, deleted ones left out.'),
('50', 'productlevel',110, 0, 1, 0, 1, 'Product Stock Levels', 'C',  'Sage50prod', 'PrCode,PrDescription,PrQtyInStock,PrQtyAllocated,PrQtyOnOrder', NULL, NULL, 'Stock levels of every product, on the second export of the hour.'),
('50', 'project',     120, 0, 1, 0, 0, 'Projects',             'C',  'Sage50proj', 'PjCode,PjName,PjStatus,PjCustomer,PjStartDate,PjEndDate', NULL, NULL, 'Projects.'),
('50', 'transHist',   130, 0, 1, 0, 0, 'Audit Trail Transactions', 'C', 'Sage50XMLTransHeader', 'headerUniqueID,TYPE,transNumber,THAccCode,THTransDate,THCustRef,THDetails,THNetAmount,THTaxAmount,outstanding', NULL, NULL, 'Transactions posted in the last days set below, and older ones still outstanding when ticked.<br>Written at the end of the export; sales ones keep to the customers exported before.'),
('50', 'transHistSplit',140, 0, 1, 0, 1, 'Audit Trail Transaction Lines', 'C', 'Sage50XMLTransSplit', 'uniqueID,headerUniqueID,invoiceNumber,TLNomCode,TLDetails,TLNetAmount,TLTaxAmount,TLTaxCode', NULL, NULL, 'The lines (splits) of the transactions above; needs Audit Trail Transactions.');
