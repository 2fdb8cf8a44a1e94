-- Database of the program: the tables, views and the one scalar function that its SQL names,
-- with small made-up sample data. Start arguments of the sample: SAMPLEDB <MStPk> 1 PRO RPOS7 1 1 1 1 0 0
-- (vertical 1, edition PRO, employee 1, company 1, division 1, location 1).

-- ---------- masters and their attributes ----------
CREATE TABLE CUSTOM_MASTER (
    MST_PK int NOT NULL PRIMARY KEY,
    Mst_Name varchar(60) NOT NULL,
    Mst_TableName varchar(60) NOT NULL,
    Mst_MainCol varchar(60) NOT NULL,
    MST_ALLOW_BULKUPDATE int NOT NULL DEFAULT 1,
    tab_style int NOT NULL DEFAULT 0
)
GO
-- One row per attribute (grid column) of a master. Flags Y/N are compared as text, the others
-- go through Val() as int.
CREATE TABLE getMasterAttributes (
    Attrib_pk int NOT NULL PRIMARY KEY,
    Mst_pk int NOT NULL,
    vert_fk int NOT NULL DEFAULT 0,
    taborder int NOT NULL DEFAULT 1,
    attriborder int NOT NULL,
    COL_USERORDER int NOT NULL,
    Col_Name varchar(60) NOT NULL,
    Col_Caption varchar(60) NOT NULL,
    Col_DisplayType varchar(10) NOT NULL,
    COl_Datatype varchar(10) NOT NULL,
    Col_Display_Pattern varchar(20) NULL,
    Col_Length int NOT NULL DEFAULT 50,
    Col_MaxVal decimal(18,3) NOT NULL DEFAULT 0,
    Col_UniqID varchar(1) NOT NULL DEFAULT 'N',
    Col_AllowNull varchar(1) NOT NULL DEFAULT 'Y',
    Col_AllCaps varchar(1) NOT NULL DEFAULT 'N',
    Col_Editable varchar(1) NOT NULL DEFAULT 'Y',
    Col_NoDuplicates varchar(1) NOT NULL DEFAULT 'N',
    Col_ListItems varchar(500) NULL,
    Col_SQL varchar(1000) NULL,
    Col_ListID varchar(60) NULL,
    Col_ListCol varchar(60) NULL,
    Col_LookUpSql varchar(1000) NULL,
    Col_LockInEdit int NOT NULL DEFAULT 0,
    COL_DONTALLOWSPLCHAR int NOT NULL DEFAULT 0,
    col_cant_hide int NOT NULL DEFAULT 0,
    Col_Isin_BulkCondition int NOT NULL DEFAULT 0,
    col_isin_bulkupdate int NOT NULL DEFAULT 1,
    COL_HIDE_4_GSTUPDATE int NOT NULL DEFAULT 0,
    Col_Defa varchar(60) NULL,
    Col_Defa_ID varchar(20) NULL,
    col_addin_viewquery varchar(1000) NULL,
    col_addin_query int NOT NULL DEFAULT 1,
    CEL_IS_PRO int NOT NULL DEFAULT 1,
    CEL_DEPENDENT_MENUID int NOT NULL DEFAULT 0
)
GO
-- Columns in the order loadlayoutui reads them by index.
CREATE TABLE custom_master_bulk_update_layout (
    cmbul_mst_fk int NOT NULL,
    cmbul_att_fk int NOT NULL,
    cmbul_is_hide int NOT NULL DEFAULT 0,
    cmbul_width int NOT NULL DEFAULT 100,
    cmbul_order int NOT NULL DEFAULT 0,
    cmbul_colname varchar(100) NOT NULL
)
GO
CREATE TABLE med_grid_layout (
    mgl_mst_pk int NOT NULL PRIMARY KEY,
    mgl_value varchar(max) NULL
)
GO
CREATE TABLE MED_MENU_GROUP_HDR (
    MEGH_GROUP_ID int NOT NULL PRIMARY KEY,
    MEGH_GROUP_NAME varchar(50) NOT NULL,
    MEGH_ISACTIVATED varchar(1) NOT NULL DEFAULT 'N'
)
GO
CREATE TABLE MED_MENU_GROUP_DTL (
    MEGD_GROUP_ID int NOT NULL,
    MEGD_MENU_ID int NOT NULL
)
GO
CREATE TABLE RSM_CONFIG (
    SECURITY_CONTROL int NOT NULL DEFAULT 0
)
GO
CREATE TABLE med_seq_mast (
    msqm_tran_type varchar(10) NOT NULL PRIMARY KEY,
    msqm_tran_slno varchar(20) NOT NULL
)
GO
CREATE TABLE Rsm_Employee_Master (
    REM_EMP_ID int NOT NULL PRIMARY KEY,
    REM_EMP_NAME varchar(60) NOT NULL,
    REM_EMP_USERID varchar(30) NOT NULL,
    REM_EMP_STATUS varchar(1) NOT NULL DEFAULT 'A',
    REM_EMP_MOBILE varchar(15) NULL,
    REM_EMP_EMAIL varchar(60) NULL
)
GO

-- ---------- departments, categories, items ----------
CREATE TABLE med_type_master (
    MTM_TYPE_CODE int NOT NULL PRIMARY KEY,
    MTM_TYPE_NAME varchar(50) NOT NULL,
    MTM_TYPE_ACTIVE varchar(1) NOT NULL DEFAULT 'Y',
    mtm_supported varchar(1) NOT NULL DEFAULT 'Y'
)
GO
-- Category headers per department (type); MCH_CAT_ANAME is the item column MIH_CATEGORY_<n>.
CREATE TABLE med_category_hdr (
    MCH_TYPE_CODE int NOT NULL,
    MCH_CAT_ANAME varchar(30) NOT NULL,
    MCH_CAT_DISPLAY_NAME varchar(50) NOT NULL,
    MCH_CAT_ENABLED varchar(1) NOT NULL DEFAULT 'Y',
    MCH_CAT_SEQUENCE int NOT NULL
)
GO
-- Category values; MCD_CAT_CODE is unique over all categories.
CREATE TABLE med_category_dtl (
    MCD_CAT_CODE int NOT NULL PRIMARY KEY,
    MCD_CAT_NAME varchar(50) NOT NULL,
    MCD_CAT_ANAME varchar(30) NOT NULL,
    MCD_TYPE_CODE int NOT NULL,
    mcd_cat_barcodeval varchar(10) NULL
)
GO
-- Category values allowed for a matrix item.
CREATE TABLE med_category_dtl_matrix (
    MCDM_ITEM_CODE int NOT NULL,
    MCDM_CAT_ANAME varchar(30) NOT NULL,
    MCDM_CAT_CODE int NOT NULL
)
GO
CREATE TABLE med_item_hdr (
    MIH_ITEM_CODE int NOT NULL PRIMARY KEY,
    MIH_ITEM_NAME varchar(100) NOT NULL,
    MIH_ITEM_NAME_SHORT varchar(30) NULL,
    MIH_ITEM_ALIAS varchar(30) NULL,
    MIH_EANCODE varchar(20) NULL,
    MIH_PRODTYPE int NOT NULL DEFAULT 1,
    MIH_MITEM_TYPE int NOT NULL DEFAULT 1,
    MIH_COMPID int NOT NULL DEFAULT 0,
    MIH_DIVIID int NOT NULL DEFAULT 0,
    MIH_ITEM_MFR_CODE int NULL,
    MIH_ITEM_TOT_STOCK decimal(18,3) NOT NULL DEFAULT 0,
    MIH_ITEM_TEMP_STOCK decimal(18,3) NOT NULL DEFAULT 0,
    MIH_PUR_PRICE money NOT NULL DEFAULT 0,
    MIH_MRP money NOT NULL DEFAULT 0,
    MIH_MAX_RATE money NOT NULL DEFAULT 0,
    MIH_ITEM_MIN_QTY int NOT NULL DEFAULT 0,
    MIH_ITEM_MAX_QTY int NOT NULL DEFAULT 0,
    MIH_LAUNCH_DATE datetime NULL,
    MIH_HSN_CODE varchar(8) NULL,
    MIH_REMARKS varchar(100) NULL,
    MIH_ACTIVITY_STATUS varchar(1) NOT NULL DEFAULT 'R',
    MIH_TRADE_CONF varchar(1) NOT NULL DEFAULT 'Y',
    MIH_APPLIES_ONLINE int NOT NULL DEFAULT 0,
    MIH_USERID varchar(30) NOT NULL DEFAULT 'ADMIN',
    MIH_GENERIC_CAT_NAME varchar(60) NULL,
    MIH_SALETAX_CODE int NOT NULL DEFAULT 0,
    MIH_PURTAX_CODE int NOT NULL DEFAULT 0,
    MIH_WEB_NAME varchar(100) NULL,
    MIH_LOYALTY_PTS int NOT NULL DEFAULT 0,
    MIH_CATEGORY_1 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_2 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_3 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_4 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_5 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_6 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_7 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_8 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_9 int NOT NULL DEFAULT 0,
    MIH_CATEGORY_10 int NOT NULL DEFAULT 0
)
GO
-- Stock rows (batches) of an item. MID_BARCODEVALUE is the custom barcode, or 'U' when each
-- unit has its own barcode in med_unique_barcode.
CREATE TABLE med_item_dtl (
    MID_ROW_ID int NOT NULL PRIMARY KEY,
    MID_ITEM_CODE int NOT NULL,
    MID_BARCODEVALUE varchar(30) NOT NULL,
    MID_MRC_PREFIX varchar(5) NOT NULL DEFAULT 'PU',
    MID_INVTYPE int NOT NULL DEFAULT 1,
    MID_BAL_STOCK decimal(18,3) NOT NULL DEFAULT 0,
    MID_TEMP_QTY decimal(18,3) NOT NULL DEFAULT 0,
    MID_MAX_RATE money NOT NULL DEFAULT 0,
    MID_MRP money NOT NULL DEFAULT 0,
    MID_PURC_NET money NOT NULL DEFAULT 0,
    MID_COMPID int NOT NULL DEFAULT 1,
    MID_DIVIID int NOT NULL DEFAULT 1,
    MID_LOCAID int NOT NULL DEFAULT 1,
    MID_CAT1 int NOT NULL DEFAULT 0,
    MID_CAT2 int NOT NULL DEFAULT 0,
    MID_CAT3 int NOT NULL DEFAULT 0,
    MID_CAT4 int NOT NULL DEFAULT 0,
    MID_CAT5 int NOT NULL DEFAULT 0,
    MID_CAT6 int NOT NULL DEFAULT 0,
    MID_CAT7 int NOT NULL DEFAULT 0,
    MID_CAT8 int NOT NULL DEFAULT 0,
    MID_CAT9 int NOT NULL DEFAULT 0,
    MID_CAT10 int NOT NULL DEFAULT 0
)
GO
-- Stored matrix combinations (item + category values) and their settings.
CREATE TABLE med_matrix_extn (
    MME_ITEM_CODE int NOT NULL,
    MME_CAT1 int NULL DEFAULT 0,
    MME_CAT2 int NULL DEFAULT 0,
    MME_CAT3 int NULL DEFAULT 0,
    MME_CAT4 int NULL DEFAULT 0,
    MME_CAT5 int NULL DEFAULT 0,
    MME_CAT6 int NULL DEFAULT 0,
    MME_CAT7 int NULL DEFAULT 0,
    MME_CAT8 int NULL DEFAULT 0,
    MME_CAT9 int NULL DEFAULT 0,
    MME_CAT10 int NULL DEFAULT 0,
    MME_RACK varchar(25) NULL,
    MME_SHELF varchar(25) NULL,
    MME_BOX varchar(25) NULL,
    MME_MIN_QTY int NULL DEFAULT 0,
    MME_MAX_QTY int NULL DEFAULT 0,
    MME_MIN_DAYS int NULL DEFAULT 0,
    MME_MAX_DAYS int NULL DEFAULT 0,
    MME_MIN_VALUE money NULL DEFAULT 0,
    MME_MAX_VALUE money NULL DEFAULT 0,
    MME_IMAGE_PATH varchar(250) NULL,
    HQ_COMB_ID int NULL,
    MME_DISC_TYPE int NULL DEFAULT 0,
    MME_DISC_VALUE money NULL DEFAULT 0,
    MME_EANCODE varchar(20) NULL,
    MME_HSN_CODE varchar(8) NULL,
    MME_APPLIES_ONLINE int NULL DEFAULT 0,
    MME_ACTIVE_STATUS int NULL DEFAULT 1,
    TS datetime NULL
)
GO
CREATE TABLE med_matrix_eancode (
    MME_ITEM_CODE int NOT NULL,
    MME_CAT1 int NULL DEFAULT 0,
    MME_CAT2 int NULL DEFAULT 0,
    MME_CAT3 int NULL DEFAULT 0,
    MME_CAT4 int NULL DEFAULT 0,
    MME_CAT5 int NULL DEFAULT 0,
    MME_CAT6 int NULL DEFAULT 0,
    MME_CAT7 int NULL DEFAULT 0,
    MME_CAT8 int NULL DEFAULT 0,
    MME_CAT9 int NULL DEFAULT 0,
    MME_CAT10 int NULL DEFAULT 0,
    MME_EANCODE varchar(20) NOT NULL,
    MME_SELLING_RATE money NOT NULL DEFAULT 0,
    TS datetime NULL
)
GO
CREATE TABLE MED_ITEM_EANCODE (
    MIE_ITEM_CODE int NOT NULL,
    MIE_EANCODE varchar(20) NOT NULL,
    MIE_RATE money NOT NULL DEFAULT 0
)
GO
CREATE TABLE med_unique_barcode (
    MUB_ID int NOT NULL PRIMARY KEY,
    MUB_ROW_ID int NOT NULL,
    MUB_ITEM_CODE int NOT NULL,
    MUB_BARCODEVALUE varchar(30) NOT NULL,
    MUB_STATUS varchar(1) NOT NULL DEFAULT 'A',
    MUB_SELLING money NOT NULL DEFAULT 0
)
GO
CREATE TABLE serialnoentry (
    BATCH_ROWID int NOT NULL,
    ITEMID int NOT NULL,
    SERIAL1 varchar(30) NOT NULL,
    STATUS varchar(1) NOT NULL DEFAULT 'A'
)
GO
-- Where an EAN code may already be used (MDV_ID 1: the matrix extension save).
CREATE TABLE MED_DUPLICATE_VALIDATION (
    MDV_ID int NOT NULL,
    MDV_SLNO int NOT NULL,
    MDV_TABLE varchar(60) NOT NULL,
    MDV_MAIN_COL varchar(60) NOT NULL,
    MDV_REF_COL varchar(60) NOT NULL,
    MDV_TRANSACTION_NAME varchar(100) NOT NULL
)
GO
CREATE TABLE MED_NOTIFY_TRANS (
    MNT_NAME varchar(30) NOT NULL,
    MNT_VALUE int NOT NULL DEFAULT 0,
    MNT_STATUS varchar(1) NOT NULL DEFAULT 'P'
)
GO
CREATE TABLE nt_ver_update (
    VER varchar(20) NOT NULL
)
GO

-- ---------- parties and places ----------
CREATE TABLE med_Company (
    MC_ID int NOT NULL PRIMARY KEY,
    MC_NAME varchar(60) NOT NULL
)
GO
CREATE TABLE med_Division (
    MD_ID int NOT NULL PRIMARY KEY,
    MD_NAME varchar(60) NOT NULL,
    MD_COMPID int NOT NULL
)
GO
CREATE TABLE med_location (
    ML_ID int NOT NULL PRIMARY KEY,
    ML_NAME varchar(60) NOT NULL,
    ML_COMPID int NOT NULL
)
GO
CREATE TABLE med_mfr_mast (
    MMM_MFR_CODE int NOT NULL PRIMARY KEY,
    MMM_MFR_NAME varchar(60) NOT NULL
)
GO
CREATE TABLE MED_CUSTOMER_MAST (
    MCM_CUST_CODE int NOT NULL PRIMARY KEY,
    MCM_CUST_NAME varchar(100) NOT NULL,
    MCM_COMPID int NOT NULL DEFAULT 0,
    MCM_DIVIID int NOT NULL DEFAULT 0,
    MCM_CUST_ADDR1 varchar(100) NULL,
    MCM_CUST_ADDR2 varchar(100) NULL,
    MCM_CUST_ADDR3 varchar(100) NULL,
    MCM_ADDR3 varchar(100) NULL,
    MCM_PLACE varchar(50) NULL,
    MCM_CUST_PIN varchar(10) NULL,
    MCM_CUST_TEL varchar(20) NULL,
    MCM_CUST_CREDIT_LIMIT money NOT NULL DEFAULT 0,
    MCM_CREDIT_DAYS int NOT NULL DEFAULT 0,
    MCM_GST varchar(20) NULL,
    MCM_VATTIN varchar(20) NULL,
    MCM_CST varchar(20) NULL,
    MCM_CUST_CREDIT_BAL money NOT NULL DEFAULT 0,
    MCM_AREA_CODE int NOT NULL DEFAULT 0,
    MCM_CUST_STATUS varchar(1) NOT NULL DEFAULT 'A',
    MCM_SALESMAN_CODE int NOT NULL DEFAULT 0,
    MCM_IP_NUMBER varchar(20) NULL,
    MCM_EMAIL varchar(60) NULL,
    MCM_TYPE_CODE int NOT NULL DEFAULT 53,
    MCM_GSTNO varchar(20) NULL,
    MCM_AADHAR_NO varchar(20) NULL,
    MCM_STATE_CODE int NOT NULL DEFAULT 0,
    MCM_EXEMPTED_TYPE varchar(10) NULL,
    MCM_REG_TYPE int NOT NULL DEFAULT 2,
    MCM_PANNO varchar(20) NULL,
    MCM_CUST_LOCATION int NOT NULL DEFAULT 0,
    MCM_CUST_ID varchar(20) NULL,
    MCM_IS_EXEMPTED int NOT NULL DEFAULT 0,
    MCM_GROUP_CODE varchar(10) NULL,
    MCM_GST_REG_TYPE int NOT NULL DEFAULT 2,
    MCM_PAN_NO varchar(20) NULL,
    MCM_LOCATION_TYPE varchar(20) NULL,
    IS_GLOBAL int NULL DEFAULT 0
)
GO
CREATE TABLE MED_DISTRIBUTOR_MAST (
    MDM_DIST_CODE int NOT NULL PRIMARY KEY,
    MDM_DIST_NAME varchar(100) NOT NULL,
    MDM_SHORT_NAME varchar(30) NULL,
    MDM_DIST_ADDR1 varchar(100) NULL,
    MDM_DIST_ADDR2 varchar(100) NULL,
    MDM_DIST_ADDR3 varchar(100) NULL,
    MDM_DIST_PIN varchar(10) NULL,
    MDM_DIST_TEL_OFF varchar(20) NULL,
    MDM_CREDITS money NOT NULL DEFAULT 0,
    MDM_DIST_CR_DAYS int NOT NULL DEFAULT 0,
    MDM_DIST_TNGST_NO varchar(20) NULL,
    MDM_VAT_TIN varchar(20) NULL,
    MDM_BALANCE money NOT NULL DEFAULT 0,
    MDM_COMPID int NOT NULL DEFAULT 0,
    MDM_DIVIID int NOT NULL DEFAULT 0,
    MDM_PAN_NO varchar(20) NULL,
    MDM_DIST_EMAIL_ID varchar(60) NULL,
    MDM_CHEQUE_PREPARE_NAME varchar(100) NULL,
    MDM_AREA_CODE int NOT NULL DEFAULT 0,
    MDM_CURRENCY_ID int NOT NULL DEFAULT 1,
    MDM_TAG varchar(1) NOT NULL DEFAULT 'A',
    MDM_TYPE_CODE int NOT NULL DEFAULT 49,
    MDM_PLACE varchar(50) NULL,
    MDM_GSTNO varchar(20) NULL,
    MDM_AADHAR_NO varchar(20) NULL,
    MDM_STATE_CODE int NOT NULL DEFAULT 0,
    MDM_REG_TYPE int NOT NULL DEFAULT 0,
    MDM_LOCATION varchar(20) NOT NULL DEFAULT 'LOCAL',
    MDM_PURC_TYPE int NOT NULL DEFAULT 49,
    MDM_GST_REG_TYPE int NOT NULL DEFAULT 0,
    MDM_LOC_CODE int NOT NULL DEFAULT 1,
    IS_GLOBAL int NULL DEFAULT 0
)
GO
-- Departments a distributor supplies.
CREATE TABLE MED_DISTRIBUTOR_TYPE_MASTER (
    MDTM_DIST_CODE int NOT NULL,
    MDTM_TYPE_CODE int NOT NULL
)
GO

-- ---------- stock transactions and the history views ----------
-- One row per stock movement of an item's stock row (MSS_ITEM_ROWID = MID_ROW_ID); MSS_UNQ_ID
-- is the unit's MUB_ID for items with unique barcodes. MSS_CAT<n> are the matrix category values.
CREATE TABLE med_stock_trans (
    MSS_ID int NOT NULL PRIMARY KEY,
    MSS_TRAN_DATE datetime NOT NULL,
    MSS_REF_NO varchar(20) NOT NULL,
    MSS_TRAN_TYPE varchar(30) NOT NULL,
    MSS_PARTY_NAME varchar(100) NULL,
    MSS_ITEMCODE int NOT NULL,
    MSS_ITEM_ROWID int NOT NULL,
    MSS_UNQ_ID int NULL,
    MSS_QTY decimal(18,3) NOT NULL DEFAULT 0,
    MSS_PUR_RATE money NOT NULL DEFAULT 0,
    MSS_SELLING money NOT NULL DEFAULT 0,
    MSS_INVOICE varchar(20) NULL,
    MSS_DIST_CODE int NULL,
    MSS_SMAN_NAME varchar(60) NULL,
    MSS_COMPID int NOT NULL DEFAULT 1,
    MSS_DIVIID int NOT NULL DEFAULT 1,
    MSS_LOCAID int NOT NULL DEFAULT 1,
    MSS_CAT1 int NOT NULL DEFAULT 0,
    MSS_CAT2 int NOT NULL DEFAULT 0,
    MSS_CAT3 int NOT NULL DEFAULT 0,
    MSS_CAT4 int NOT NULL DEFAULT 0,
    MSS_CAT5 int NOT NULL DEFAULT 0,
    MSS_CAT6 int NOT NULL DEFAULT 0,
    MSS_CAT7 int NOT NULL DEFAULT 0,
    MSS_CAT8 int NOT NULL DEFAULT 0,
    MSS_CAT9 int NOT NULL DEFAULT 0,
    MSS_CAT10 int NOT NULL DEFAULT 0
)
GO
CREATE VIEW VU_ITEMTRANHISTORY AS
SELECT s.MSS_ID, s.MSS_TRAN_DATE, s.MSS_REF_NO, s.MSS_TRAN_TYPE AS Description, s.MSS_PARTY_NAME AS tran_name,
    s.MSS_PUR_RATE, s.MSS_SELLING, s.MSS_QTY AS Qty, s.MSS_INVOICE, s.MSS_ITEMCODE, s.MSS_ITEM_ROWID,
    s.MSS_DIST_CODE AS DistCode, s.MSS_SMAN_NAME AS SmanName, s.MSS_COMPID, s.MSS_DIVIID, s.MSS_LOCAID,
    s.MSS_CAT1, s.MSS_CAT2, s.MSS_CAT3, s.MSS_CAT4, s.MSS_CAT5, s.MSS_CAT6, s.MSS_CAT7, s.MSS_CAT8, s.MSS_CAT9, s.MSS_CAT10,
    d.MID_INVTYPE, h.MIH_ITEM_NAME, h.MIH_ITEM_MFR_CODE,
    h.MIH_CATEGORY_1, h.MIH_CATEGORY_2, h.MIH_CATEGORY_3, h.MIH_CATEGORY_4, h.MIH_CATEGORY_5,
    h.MIH_CATEGORY_6, h.MIH_CATEGORY_7, h.MIH_CATEGORY_8, h.MIH_CATEGORY_9, h.MIH_CATEGORY_10,
    m.MMM_MFR_NAME, c.MC_NAME, v.MD_NAME, l.ML_NAME
FROM med_stock_trans s
    INNER JOIN med_item_hdr h ON h.MIH_ITEM_CODE = s.MSS_ITEMCODE
    INNER JOIN med_item_dtl d ON d.MID_ROW_ID = s.MSS_ITEM_ROWID
    LEFT JOIN med_mfr_mast m ON m.MMM_MFR_CODE = h.MIH_ITEM_MFR_CODE
    LEFT JOIN med_Company c ON c.MC_ID = s.MSS_COMPID
    LEFT JOIN med_Division v ON v.MD_ID = s.MSS_DIVIID
    LEFT JOIN med_location l ON l.ML_ID = s.MSS_LOCAID
GO
CREATE VIEW ItemUniquBarcodehistory AS
SELECT s.MSS_TRAN_DATE AS tdate, s.MSS_REF_NO AS tno, s.MSS_TRAN_TYPE AS Descr, s.MSS_PARTY_NAME AS nam,
    s.MSS_PUR_RATE AS landing, s.MSS_SELLING AS selling, s.MSS_QTY AS Qty, s.MSS_INVOICE AS Invno,
    s.MSS_ITEMCODE AS ITEMCD, s.MSS_UNQ_ID AS unq_tran_id, s.MSS_DIST_CODE AS DistCode, s.MSS_SMAN_NAME AS SmanName,
    s.MSS_COMPID AS compid, s.MSS_DIVIID AS diviid, s.MSS_LOCAID AS locaid,
    s.MSS_CAT1 AS cat1, s.MSS_CAT2 AS cat2, s.MSS_CAT3 AS cat3, s.MSS_CAT4 AS cat4, s.MSS_CAT5 AS cat5,
    s.MSS_CAT6 AS cat6, s.MSS_CAT7 AS cat7, s.MSS_CAT8 AS cat8, s.MSS_CAT9 AS cat9, s.MSS_CAT10 AS cat10,
    d.MID_INVTYPE, h.MIH_ITEM_NAME, h.MIH_ITEM_MFR_CODE,
    h.MIH_CATEGORY_1, h.MIH_CATEGORY_2, h.MIH_CATEGORY_3, h.MIH_CATEGORY_4, h.MIH_CATEGORY_5,
    h.MIH_CATEGORY_6, h.MIH_CATEGORY_7, h.MIH_CATEGORY_8, h.MIH_CATEGORY_9, h.MIH_CATEGORY_10,
    m.MMM_MFR_NAME, c.MC_NAME, v.MD_NAME, l.ML_NAME
FROM med_stock_trans s
    INNER JOIN med_unique_barcode u ON u.MUB_ID = s.MSS_UNQ_ID
    INNER JOIN med_item_hdr h ON h.MIH_ITEM_CODE = s.MSS_ITEMCODE
    INNER JOIN med_item_dtl d ON d.MID_ROW_ID = s.MSS_ITEM_ROWID
    LEFT JOIN med_mfr_mast m ON m.MMM_MFR_CODE = h.MIH_ITEM_MFR_CODE
    LEFT JOIN med_Company c ON c.MC_ID = s.MSS_COMPID
    LEFT JOIN med_Division v ON v.MD_ID = s.MSS_DIVIID
    LEFT JOIN med_location l ON l.ML_ID = s.MSS_LOCAID
GO

-- ---------- matrix names ----------
-- "display name:value name" of each category value, display name from its department's header.
CREATE VIEW VU_MATRIX_CATNAME AS
SELECT d.MCD_CAT_CODE, h.MCH_CAT_DISPLAY_NAME + ':' + d.MCD_CAT_NAME AS CAT_LINE
FROM med_category_dtl d
    INNER JOIN med_category_hdr h ON h.MCH_TYPE_CODE = d.MCD_TYPE_CODE AND h.MCH_CAT_ANAME = d.MCD_CAT_ANAME
GO
-- One line per non-zero category value of a matrix combination, joined by CHAR(10); '' when none.
CREATE FUNCTION dbo.GetMatrix_name(@item int, @cat1 int, @cat2 int, @cat3 int, @cat4 int, @cat5 int,
    @cat6 int, @cat7 int, @cat8 int, @cat9 int, @cat10 int)
RETURNS varchar(max)
AS
BEGIN
    RETURN (SELECT SUBSTRING(
          ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat1), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat2), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat3), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat4), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat5), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat6), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat7), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat8), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat9), '')
        + ISNULL((SELECT CHAR(10) + CAT_LINE FROM VU_MATRIX_CATNAME WHERE MCD_CAT_CODE = @cat10), ''),
        2, 4000))
END
GO

-- ==================== sample data ====================
INSERT INTO CUSTOM_MASTER (MST_PK, Mst_Name, Mst_TableName, Mst_MainCol, MST_ALLOW_BULKUPDATE, tab_style) VALUES
(1, 'Item Master', 'med_item_hdr', 'MIH_ITEM_CODE', 1, 0),
(3, 'Customer Master', 'MED_CUSTOMER_MAST', 'MCM_CUST_CODE', 1, 0),
(5, 'Manufacturer Master', 'med_mfr_mast', 'MMM_MFR_CODE', 0, 0),
(11, 'Distributor Master', 'MED_DISTRIBUTOR_MAST', 'MDM_DIST_CODE', 1, 0),
(109, 'Employee Master', 'Rsm_Employee_Master', 'REM_EMP_ID', 1, 1)
GO
-- Item master (1): one attribute per kind. Category columns read med_category_dtl (Col_SQL);
-- 'Season' is a disabled category (no column), 'Web Name' shows through the activated menu
-- group 501, 'Loyalty Points' is hidden (edition off, menu group not activated), the tax codes
-- belong to vertical 44 only. Company and division columns are named in lower case, as the
-- screen compares them to lock them.
INSERT INTO getMasterAttributes (Attrib_pk, Mst_pk, vert_fk, taborder, attriborder, COL_USERORDER, Col_Name, Col_Caption,
    Col_DisplayType, COl_Datatype, Col_Display_Pattern, Col_Length, Col_MaxVal, Col_UniqID, Col_AllowNull, Col_AllCaps,
    Col_Editable, Col_NoDuplicates, Col_ListItems, Col_SQL, Col_ListID, Col_ListCol, Col_LockInEdit, COL_DONTALLOWSPLCHAR,
    col_cant_hide, col_isin_bulkupdate, COL_HIDE_4_GSTUPDATE, col_addin_viewquery, CEL_IS_PRO, CEL_DEPENDENT_MENUID) VALUES
(101, 1, 0, 1, 1, 1, 'MIH_ITEM_CODE', 'Code', 'Text', 'Int', NULL, 10, 999999, 'Y', 'N', 'N', 'N', 'Y', NULL, NULL, NULL, NULL, 1, 0, 1, 0, 1, NULL, 1, 0),
(102, 1, 0, 1, 2, 2, 'MIH_ITEM_NAME', 'Name', 'Text', 'Text', NULL, 100, 0, 'N', 'N', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 1, 1, 1, NULL, 1, 0),
(103, 1, 0, 1, 3, 3, 'MIH_ITEM_NAME_SHORT', 'Short Name', 'Text', 'Text', NULL, 30, 0, 'N', 'Y', 'Y', 'Y', 'Y', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(104, 1, 0, 1, 4, 4, 'MIH_ITEM_ALIAS', 'Alias', 'Text', 'Text', NULL, 30, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 1, 0, 0, 1, 0, NULL, 1, 0),
(105, 1, 0, 1, 5, 5, 'MIH_EANCODE', 'EAN Code', 'Text', 'Text', NULL, 20, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 0, 0, NULL, 1, 0),
(106, 1, 0, 1, 6, 6, 'MIH_PRODTYPE', 'Product Type', 'List', 'Int', NULL, 2, 9, 'N', 'N', 'N', 'Y', 'N', '1~Regular,2~Serial No,4~Matrix', NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(107, 1, 0, 1, 7, 7, 'MIH_ACTIVITY_STATUS', 'Activity Status', 'List', 'Text', NULL, 1, 0, 'N', 'N', 'N', 'Y', 'N', 'R~Regular,S~Seasonal/Conditional,N~Inactive', NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(108, 1, 0, 1, 8, 8, 'CURRENT_STOCK', 'Current Stock', 'Text', 'Int', NULL, 10, 0, 'N', 'Y', 'N', 'N', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 0, 0, 'select sum(mid_bal_stock) from med_item_dtl where mid_item_code=param1', 1, 0),
(109, 1, 0, 2, 1, 9, 'MIH_MRP', 'Selling Price', 'Text', 'Money', '0.00', 12, 99999.99, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(110, 1, 0, 2, 2, 10, 'MIH_MAX_RATE', 'MRP', 'Text', 'Money', NULL, 12, 99999, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(111, 1, 0, 2, 3, 11, 'MIH_PUR_PRICE', 'Purchase Price', 'Text', 'Money', '0.000', 12, 9999.999, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(112, 1, 0, 2, 4, 12, 'MIH_ITEM_MIN_QTY', 'Min Qty', 'Text', 'Int', NULL, 5, 9999, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(113, 1, 0, 2, 5, 13, 'MIH_ITEM_MAX_QTY', 'Max Qty', 'Text', 'Int', NULL, 5, 9999, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(114, 1, 0, 2, 6, 14, 'MIH_LAUNCH_DATE', 'Launch Date', 'Text', 'Date', NULL, 10, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(115, 1, 0, 2, 7, 15, 'MIH_HSN_CODE', 'HSN Code', 'Text', 'Text', NULL, 8, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 1, NULL, 1, 0),
(116, 1, 0, 2, 8, 16, 'MIH_REMARKS', 'Remarks', 'Text', 'Text', NULL, 100, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 1, 0, 1, 0, NULL, 1, 0),
(117, 1, 0, 3, 1, 17, 'MIH_ITEM_MFR_CODE', 'Manufacturer', 'LOV', 'Int', NULL, 10, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, 'select mmm_mfr_code,mmm_mfr_name from med_mfr_mast', 'mmm_mfr_code', 'mmm_mfr_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(118, 1, 0, 3, 2, 18, 'mih_compid', 'Company Name', 'LOV', 'Int', NULL, 10, 0, 'N', 'N', 'N', 'Y', 'N', NULL, 'select mc_id,mc_name from med_company', 'mc_id', 'mc_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(119, 1, 0, 3, 3, 19, 'mih_diviid', 'Division Name', 'LOV', 'Int', NULL, 10, 0, 'N', 'N', 'N', 'Y', 'N', NULL, 'select md_id,md_name from med_division', 'md_id', 'md_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(120, 1, 0, 4, 1, 20, 'MIH_CATEGORY_1', 'Category 1', 'LOV', 'Int', NULL, 10, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, 'select mcd_cat_code,mcd_cat_name from med_category_dtl where mcd_cat_aname=''MIH_CATEGORY_1'' and mcd_type_code=', 'mcd_cat_code', 'mcd_cat_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(121, 1, 0, 4, 2, 21, 'MIH_CATEGORY_2', 'Category 2', 'LOV', 'Int', NULL, 10, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, 'select mcd_cat_code,mcd_cat_name from med_category_dtl where mcd_type_code=<<VERTICALID>> and mcd_cat_aname=''MIH_CATEGORY_2''', 'mcd_cat_code', 'mcd_cat_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(122, 1, 0, 4, 3, 22, 'MIH_CATEGORY_3', 'Category 3', 'LOV', 'Int', NULL, 10, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, 'select mcd_cat_code,mcd_cat_name from med_category_dtl where mcd_cat_aname=''MIH_CATEGORY_3'' and mcd_type_code=', 'mcd_cat_code', 'mcd_cat_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(123, 1, 0, 4, 4, 23, 'MIH_CATEGORY_4', 'Category 4', 'LOV', 'Int', NULL, 10, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, 'select mcd_cat_code,mcd_cat_name from med_category_dtl where mcd_cat_aname=''MIH_CATEGORY_4'' and mcd_type_code=', 'mcd_cat_code', 'mcd_cat_name', 0, 0, 0, 1, 1, NULL, 1, 0),
(124, 1, 0, 4, 5, 24, 'MIH_CATEGORY_5', 'Category 5', 'LOV', 'Int', NULL, 10, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, 'select mcd_cat_code,mcd_cat_name from med_category_dtl where mcd_cat_aname=''MIH_CATEGORY_5'' and mcd_type_code=', 'mcd_cat_code', 'mcd_cat_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(125, 1, 0, 5, 1, 25, 'MIH_WEB_NAME', 'Web Name', 'Text', 'Text', NULL, 100, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 0, 501),
(126, 1, 0, 5, 2, 26, 'MIH_LOYALTY_PTS', 'Loyalty Points', 'Text', 'Int', NULL, 5, 999, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 0, 502),
(127, 1, 44, 5, 3, 27, 'MIH_SALETAX_CODE', 'Sale Tax Code', 'Text', 'Int', NULL, 5, 999, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 1, NULL, 1, 0),
(128, 1, 44, 5, 4, 28, 'MIH_PURTAX_CODE', 'Purchase Tax Code', 'Text', 'Int', NULL, 5, 999, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 1, NULL, 1, 0),
-- Customer master (3)
(301, 3, 0, 1, 1, 1, 'MCM_CUST_CODE', 'Code', 'Text', 'Int', NULL, 10, 999999, 'Y', 'N', 'N', 'N', 'Y', NULL, NULL, NULL, NULL, 1, 0, 1, 0, 0, NULL, 1, 0),
(302, 3, 0, 1, 2, 2, 'MCM_CUST_NAME', 'Name', 'Text', 'Text', NULL, 100, 0, 'N', 'N', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 1, 1, 0, NULL, 1, 0),
(303, 3, 0, 1, 3, 3, 'MCM_CUST_TEL', 'Phone', 'Text', 'Text', NULL, 20, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(304, 3, 0, 1, 4, 4, 'MCM_EMAIL', 'E-mail', 'Text', 'Text', NULL, 60, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(305, 3, 0, 1, 5, 5, 'MCM_CUST_CREDIT_LIMIT', 'Credit Limit', 'Text', 'Money', '0.00', 12, 9999999.99, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(306, 3, 0, 1, 6, 6, 'MCM_CREDIT_DAYS', 'Credit Days', 'Text', 'Int', NULL, 3, 365, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(307, 3, 0, 1, 7, 7, 'MCM_CUST_STATUS', 'Status', 'List', 'Text', NULL, 1, 0, 'N', 'N', 'N', 'Y', 'N', 'A~Active,I~Inactive', NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(308, 3, 0, 1, 8, 8, 'mcm_compid', 'Company Name', 'LOV', 'Int', NULL, 10, 0, 'N', 'N', 'N', 'Y', 'N', NULL, 'select mc_id,mc_name from med_company', 'mc_id', 'mc_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(309, 3, 0, 1, 9, 9, 'mcm_diviid', 'Division Name', 'LOV', 'Int', NULL, 10, 0, 'N', 'N', 'N', 'Y', 'N', NULL, 'select md_id,md_name from med_division', 'md_id', 'md_name', 0, 0, 0, 1, 0, NULL, 1, 0),
-- Distributor master (11)
(1101, 11, 0, 1, 1, 1, 'MDM_DIST_CODE', 'Code', 'Text', 'Int', NULL, 10, 999999, 'Y', 'N', 'N', 'N', 'Y', NULL, NULL, NULL, NULL, 1, 0, 1, 0, 0, NULL, 1, 0),
(1102, 11, 0, 1, 2, 2, 'MDM_DIST_NAME', 'Name', 'Text', 'Text', NULL, 100, 0, 'N', 'N', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 1, 1, 0, NULL, 1, 0),
(1103, 11, 0, 1, 3, 3, 'MDM_SHORT_NAME', 'Short Name', 'Text', 'Text', NULL, 30, 0, 'N', 'Y', 'Y', 'Y', 'Y', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(1104, 11, 0, 1, 4, 4, 'MDM_DIST_TEL_OFF', 'Phone', 'Text', 'Text', NULL, 20, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(1105, 11, 0, 1, 5, 5, 'MDM_DIST_EMAIL_ID', 'E-mail', 'Text', 'Text', NULL, 60, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(1106, 11, 0, 1, 6, 6, 'MDM_CREDITS', 'Credit Limit', 'Text', 'Money', '0.00', 12, 9999999.99, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(1107, 11, 0, 1, 7, 7, 'MDM_DIST_CR_DAYS', 'Credit Days', 'Text', 'Int', NULL, 3, 365, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(1108, 11, 0, 1, 8, 8, 'mdm_compid', 'Company Name', 'LOV', 'Int', NULL, 10, 0, 'N', 'N', 'N', 'Y', 'N', NULL, 'select mc_id,mc_name from med_company', 'mc_id', 'mc_name', 0, 0, 0, 1, 0, NULL, 1, 0),
(1109, 11, 0, 1, 9, 9, 'mdm_diviid', 'Division', 'LOV', 'Int', NULL, 10, 0, 'N', 'N', 'N', 'Y', 'N', NULL, 'select md_id,md_name from med_division', 'md_id', 'md_name', 0, 0, 0, 1, 0, NULL, 1, 0),
-- Employee master (109), ordered by COL_USERORDER (tab_style 1)
(10901, 109, 0, 1, 1, 1, 'REM_EMP_ID', 'Code', 'Text', 'Int', NULL, 10, 9999, 'Y', 'N', 'N', 'N', 'Y', NULL, NULL, NULL, NULL, 1, 0, 1, 0, 0, NULL, 1, 0),
(10902, 109, 0, 1, 2, 2, 'REM_EMP_NAME', 'Name', 'Text', 'Text', NULL, 60, 0, 'N', 'N', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 1, 1, 0, NULL, 1, 0),
(10903, 109, 0, 1, 3, 6, 'REM_EMP_USERID', 'User ID', 'Text', 'Text', NULL, 30, 0, 'N', 'N', 'N', 'Y', 'Y', NULL, NULL, NULL, NULL, 0, 1, 0, 1, 0, NULL, 1, 0),
(10904, 109, 0, 1, 4, 3, 'REM_EMP_STATUS', 'Status', 'List', 'Text', NULL, 1, 0, 'N', 'N', 'N', 'Y', 'N', 'A~Active,I~Inactive', NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(10905, 109, 0, 1, 5, 4, 'REM_EMP_MOBILE', 'Mobile', 'Text', 'Text', NULL, 15, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0),
(10906, 109, 0, 1, 6, 5, 'REM_EMP_EMAIL', 'E-mail', 'Text', 'Text', NULL, 60, 0, 'N', 'Y', 'N', 'Y', 'N', NULL, NULL, NULL, NULL, 0, 0, 0, 1, 0, NULL, 1, 0)
GO
-- Saved design of the employee grid: User ID hidden.
INSERT INTO custom_master_bulk_update_layout (cmbul_mst_fk, cmbul_att_fk, cmbul_is_hide, cmbul_width, cmbul_order, cmbul_colname) VALUES
(109, 10902, 0, 180, 1, 'Name'),
(109, 10903, 1, 100, 5, 'User ID')
GO
INSERT INTO MED_MENU_GROUP_HDR (MEGH_GROUP_ID, MEGH_GROUP_NAME, MEGH_ISACTIVATED) VALUES
(1, 'Web Shop', 'Y'),
(2, 'Loyalty', 'N')
GO
INSERT INTO MED_MENU_GROUP_DTL (MEGD_GROUP_ID, MEGD_MENU_ID) VALUES
(1, 501),
(2, 502)
GO
INSERT INTO RSM_CONFIG (SECURITY_CONTROL) VALUES (0)
GO
-- ISSCM 0: no SCM item filter; BCUST set: custom barcodes are searched; CAHIS: category of the history.
INSERT INTO med_seq_mast (msqm_tran_type, msqm_tran_slno) VALUES
('ISSCM', '0'),
('BCUST', '1'),
('CAHIS', '1')
GO
-- Employee 9001 is above the 5000 limit and never listed.
INSERT INTO Rsm_Employee_Master (REM_EMP_ID, REM_EMP_NAME, REM_EMP_USERID, REM_EMP_STATUS, REM_EMP_MOBILE, REM_EMP_EMAIL) VALUES
(1, 'Administrator', 'ADMIN', 'A', '9876543210', 'admin@example.com'),
(2, 'Anita Rao', 'ANITA', 'A', '9845012345', 'anita@example.com'),
(3, 'Bala Kumar', 'BALA', 'A', '9900112233', 'bala@example.com'),
(4, 'Chitra Devi', 'CHITRA', 'A', '9123456780', 'chitra@example.com'),
(5, 'David Paul', 'DAVID', 'I', '9988776655', 'david@example.com'),
(6, 'Esha Menon', 'ESHA', 'A', NULL, NULL),
(9001, 'Support Login', 'SUPPORT', 'A', NULL, NULL)
GO
INSERT INTO med_type_master (MTM_TYPE_CODE, MTM_TYPE_NAME, MTM_TYPE_ACTIVE, mtm_supported) VALUES
(1, 'General Store', 'Y', 'Y'),
(2, 'Footwear', 'Y', 'Y'),
(3, 'Services', 'N', 'N')
GO
INSERT INTO med_category_hdr (MCH_TYPE_CODE, MCH_CAT_ANAME, MCH_CAT_DISPLAY_NAME, MCH_CAT_ENABLED, MCH_CAT_SEQUENCE) VALUES
(1, 'MIH_CATEGORY_1', 'Brand', 'Y', 1),
(1, 'MIH_CATEGORY_2', 'Colour', 'Y', 2),
(1, 'MIH_CATEGORY_3', 'Size', 'Y', 3),
(1, 'MIH_CATEGORY_4', 'Schedule', 'Y', 4),
(1, 'MIH_CATEGORY_5', 'Season', 'N', 5),
(2, 'MIH_CATEGORY_1', 'Brand', 'Y', 1),
(2, 'MIH_CATEGORY_2', 'Shoe Size', 'Y', 2)
GO
INSERT INTO med_category_dtl (MCD_CAT_CODE, MCD_CAT_NAME, MCD_CAT_ANAME, MCD_TYPE_CODE, mcd_cat_barcodeval) VALUES
(101, 'Acme', 'MIH_CATEGORY_1', 1, 'AC'),
(102, 'Zenith', 'MIH_CATEGORY_1', 1, 'ZN'),
(103, 'Nova', 'MIH_CATEGORY_1', 1, 'NV'),
(201, 'Red', 'MIH_CATEGORY_2', 1, 'RD'),
(202, 'Blue', 'MIH_CATEGORY_2', 1, 'BL'),
(203, 'Black', 'MIH_CATEGORY_2', 1, 'BK'),
(204, 'White', 'MIH_CATEGORY_2', 1, 'WH'),
(301, 'S', 'MIH_CATEGORY_3', 1, 'S'),
(302, 'M', 'MIH_CATEGORY_3', 1, 'M'),
(303, 'L', 'MIH_CATEGORY_3', 1, 'L'),
(304, 'XL', 'MIH_CATEGORY_3', 1, 'XL'),
(401, '1-Scheduled', 'MIH_CATEGORY_4', 1, 'S1'),
(402, '2-Non-Scheduled', 'MIH_CATEGORY_4', 1, 'S2'),
(403, '3-Others', 'MIH_CATEGORY_4', 1, 'S3'),
(501, 'Summer', 'MIH_CATEGORY_5', 1, 'SU'),
(502, 'Winter', 'MIH_CATEGORY_5', 1, 'WI'),
(111, 'Stride', 'MIH_CATEGORY_1', 2, 'ST'),
(112, 'Trek', 'MIH_CATEGORY_1', 2, 'TR'),
(311, '7', 'MIH_CATEGORY_2', 2, '7'),
(312, '8', 'MIH_CATEGORY_2', 2, '8'),
(313, '9', 'MIH_CATEGORY_2', 2, '9')
GO
-- Matrix items (prodtype 4): 120 T-shirt, 121 jeans, 122 hoodie (department 1), 130 shoe (department 2).
INSERT INTO med_category_dtl_matrix (MCDM_ITEM_CODE, MCDM_CAT_ANAME, MCDM_CAT_CODE) VALUES
(120, 'MIH_CATEGORY_1', 101),
(120, 'MIH_CATEGORY_2', 201),
(120, 'MIH_CATEGORY_2', 202),
(120, 'MIH_CATEGORY_2', 203),
(120, 'MIH_CATEGORY_3', 301),
(120, 'MIH_CATEGORY_3', 302),
(120, 'MIH_CATEGORY_3', 303),
(121, 'MIH_CATEGORY_2', 202),
(121, 'MIH_CATEGORY_2', 203),
(121, 'MIH_CATEGORY_3', 302),
(121, 'MIH_CATEGORY_3', 303),
(121, 'MIH_CATEGORY_3', 304),
(122, 'MIH_CATEGORY_2', 203),
(122, 'MIH_CATEGORY_2', 204),
(122, 'MIH_CATEGORY_3', 302),
(122, 'MIH_CATEGORY_3', 303),
(130, 'MIH_CATEGORY_1', 111),
(130, 'MIH_CATEGORY_2', 311),
(130, 'MIH_CATEGORY_2', 312),
(130, 'MIH_CATEGORY_2', 313)
GO
INSERT INTO med_item_hdr (MIH_ITEM_CODE, MIH_ITEM_NAME, MIH_ITEM_NAME_SHORT, MIH_ITEM_ALIAS, MIH_EANCODE, MIH_PRODTYPE, MIH_MITEM_TYPE,
    MIH_COMPID, MIH_DIVIID, MIH_ITEM_MFR_CODE, MIH_ITEM_TOT_STOCK, MIH_PUR_PRICE, MIH_MRP, MIH_MAX_RATE, MIH_ITEM_MIN_QTY, MIH_ITEM_MAX_QTY,
    MIH_LAUNCH_DATE, MIH_HSN_CODE, MIH_REMARKS, MIH_ACTIVITY_STATUS, MIH_TRADE_CONF, MIH_APPLIES_ONLINE, MIH_WEB_NAME,
    MIH_CATEGORY_1, MIH_CATEGORY_2, MIH_CATEGORY_3, MIH_CATEGORY_4) VALUES
(101, 'Paracetamol 500mg Tab', 'PARA500', 'P500', '8901000000011', 1, 1, 1, 1, 1, 75, 1.2, 2, 2.5, 10, 100, '2022-04-01', '3004', 'Strip of 10', 'R', 'Y', 0, 'Paracetamol 500', 101, 0, 0, 401),
(102, 'Cough Syrup 100ml', 'COUGH100', 'CS100', '8901000000028', 1, 1, 1, 1, 2, 30, 45.5, 60, 65, 5, 50, '2022-08-15', '3004', 'Bottle', 'R', 'Y', 0, NULL, 102, 0, 0, 402),
(103, 'Hand Sanitizer 200ml', 'SANI200', 'HS200', '8901000000035', 1, 1, 1, 1, 3, 40, 30, 50, 55, 5, 60, '2023-01-15', '3808', NULL, 'S', 'Y', 0, NULL, 103, 0, 0, 403),
(104, 'Steel Water Bottle', 'BOTTLE1L', 'SWB', '8901000000042', 1, 1, 1, 1, 3, 15, 150, 249, 299, 2, 20, '2023-06-10', '7323', NULL, 'R', 'Y', 1, 'Steel Bottle 1L', 101, 202, 0, 403),
(105, 'Mobile Phone X1', 'PHONEX1', 'MPX1', '8901000000059', 2, 1, 1, 1, 2, 5, 8000, 9999, 10999, 1, 10, '2023-09-01', '8517', 'IMEI tracked', 'R', 'Y', 1, NULL, 102, 203, 0, 403),
(106, 'Wrist Watch W5', 'WATCHW5', 'WW5', '8901000000066', 1, 1, 1, 1, 3, 3, 1200, 1899, 1999, 1, 5, '2024-01-05', '9102', 'Unique barcodes', 'R', 'Y', 0, NULL, 103, 0, 0, 403),
(107, 'Notebook A5', 'NOTEA5', 'NB5', '8901000000073', 1, 1, 1, 2, 3, 100, 25, 40, 45, 20, 200, '2021-11-20', '4820', NULL, 'R', 'Y', 0, NULL, 103, 204, 0, 403),
(108, 'Discontinued Soap', 'SOAPOLD', 'DS', '8901000000080', 1, 1, 1, 1, 1, 0, 15, 22, 25, 0, 0, NULL, '3401', 'Not traded', 'N', 'N', 0, NULL, 101, 0, 0, 403),
(120, 'Classic T-Shirt', 'TSHIRT', 'CTS', '8901000001209', 4, 1, 1, 1, 4, 24, 180, 399, 449, 5, 50, '2024-02-01', '6109', NULL, 'R', 'Y', 0, NULL, 101, 0, 0, 0),
(121, 'Denim Jeans', 'JEANS', 'DJ', '8901000001216', 4, 1, 1, 1, 4, 21, 650, 1299, 1499, 5, 40, '2024-02-01', '6203', NULL, 'R', 'Y', 1, NULL, 0, 0, 0, 0),
(122, 'Hoodie', 'HOODIE', 'HD', '8901000001223', 4, 1, 1, 1, 4, 4, 500, 999, 1099, 2, 20, '2024-03-01', '6110', NULL, 'S', 'Y', 0, NULL, 0, 0, 0, 0),
(130, 'Running Shoe', 'RUNSHOE', 'RS', '8901000001308', 4, 2, 1, 1, 4, 7, 1100, 1999, 2199, 2, 20, '2024-03-15', '6404', NULL, 'R', 'Y', 0, NULL, 111, 0, 0, 0),
(500101, 'Gift Wrapping', 'GIFTWRAP', 'GW', NULL, 1, 3, 1, 1, NULL, 0, 0, 20, 20, 0, 0, NULL, '9985', 'Service', 'R', 'Y', 0, NULL, 0, 0, 0, 0)
GO
-- Row 7 carries unique barcodes (U), row 13 is an IM row that real combinations leave out.
INSERT INTO med_item_dtl (MID_ROW_ID, MID_ITEM_CODE, MID_BARCODEVALUE, MID_MRC_PREFIX, MID_INVTYPE, MID_BAL_STOCK, MID_MAX_RATE, MID_MRP, MID_PURC_NET,
    MID_COMPID, MID_DIVIID, MID_LOCAID, MID_CAT1, MID_CAT2, MID_CAT3, MID_CAT4) VALUES
(1, 101, 'B101A', 'PU', 1, 50, 2.5, 2, 1.2, 1, 1, 1, 101, 0, 0, 401),
(2, 101, 'B101B', 'PU', 1, 20, 2.5, 2, 1.2, 1, 1, 2, 101, 0, 0, 401),
(3, 101, 'B101C', 'PU', 2, 5, 2.5, 2, 1.2, 1, 1, 1, 101, 0, 0, 401),
(4, 102, 'B102A', 'PU', 1, 30, 65, 60, 45.5, 1, 1, 1, 102, 0, 0, 402),
(5, 103, 'B103A', 'PU', 1, 40, 55, 50, 30, 1, 1, 1, 103, 0, 0, 403),
(6, 104, 'B104A', 'PU', 1, 15, 299, 249, 150, 1, 1, 1, 101, 202, 0, 403),
(7, 106, 'U', 'PU', 1, 3, 1999, 1899, 1200, 1, 1, 1, 103, 0, 0, 403),
(8, 105, 'B105A', 'PU', 1, 5, 10999, 9999, 8000, 1, 1, 1, 102, 203, 0, 403),
(9, 107, 'B107A', 'PU', 1, 100, 45, 40, 25, 1, 2, 1, 103, 204, 0, 403),
(10, 108, 'B108A', 'PU', 1, 0, 25, 22, 15, 1, 1, 1, 101, 0, 0, 403),
(11, 120, 'B120A', 'PU', 1, 10, 449, 399, 180, 1, 1, 1, 101, 201, 301, 0),
(12, 120, 'B120B', 'PU', 1, 8, 449, 399, 180, 1, 1, 1, 101, 202, 302, 0),
(13, 120, 'B120C', 'IM', 1, 2, 449, 399, 180, 1, 1, 1, 101, 203, 301, 0),
(14, 120, 'B120D', 'PU', 1, 4, 449, 399, 180, 1, 1, 2, 101, 203, 303, 0),
(15, 121, 'B121A', 'PU', 1, 12, 1499, 1299, 650, 1, 1, 1, 0, 202, 302, 0),
(16, 121, 'B121B', 'PU', 1, 9, 1499, 1299, 650, 1, 1, 1, 0, 202, 303, 0),
(17, 122, 'B122A', 'PU', 1, 4, 1099, 999, 500, 1, 1, 1, 0, 203, 302, 0),
(18, 130, 'B130A', 'PU', 1, 7, 2199, 1999, 1100, 1, 1, 1, 111, 311, 0, 0),
(19, 500101, 'B5001', 'PU', 1, 0, 20, 20, 0, 1, 1, 1, 0, 0, 0, 0)
GO
-- Stored combinations; EAN 8902000001299 is taken in Matrix Vs Eancode with a selling rate.
INSERT INTO med_matrix_extn (MME_ITEM_CODE, MME_CAT1, MME_CAT2, MME_CAT3, MME_RACK, MME_SHELF, MME_BOX, MME_MIN_QTY, MME_MAX_QTY,
    MME_MIN_DAYS, MME_MAX_DAYS, MME_MIN_VALUE, MME_MAX_VALUE, MME_IMAGE_PATH, MME_DISC_TYPE, MME_DISC_VALUE, MME_EANCODE,
    MME_HSN_CODE, MME_APPLIES_ONLINE, MME_ACTIVE_STATUS, TS) VALUES
(120, 101, 201, 301, 'R1', 'S1', 'B1', 2, 10, 7, 30, 500, 4000, '', 1, 5, '8902000001201', '6109', 1, 1, '2024-02-10'),
(120, 101, 201, 302, 'R1', 'S1', 'B2', 2, 10, 7, 30, 500, 4000, '', 2, 20, '8902000001202', '6109', 0, 1, '2024-02-10'),
(120, 101, 202, 302, 'R1', 'S2', 'B1', 1, 8, 7, 30, 400, 3000, '', 0, 0, '', '6109', 0, 0, '2024-02-10'),
(121, 0, 202, 302, 'R2', 'S1', 'B1', 2, 12, 10, 45, 1000, 9000, '', 0, 0, '8902000001211', '6203', 1, 1, '2024-02-12'),
(121, 0, 203, 303, 'R2', 'S1', 'B2', 2, 12, 10, 45, 1000, 9000, '', 1, 10, '8902000001212', '6203', 1, 1, '2024-02-12'),
(130, 111, 311, 0, 'R5', 'S1', 'B1', 1, 6, 7, 30, 2000, 8000, '', 0, 0, '8902000001301', '6404', 0, 1, '2024-03-20')
GO
INSERT INTO med_matrix_eancode (MME_ITEM_CODE, MME_CAT1, MME_CAT2, MME_CAT3, MME_EANCODE, MME_SELLING_RATE, TS) VALUES
(120, 101, 201, 301, '8902000001201', 0, '2024-02-10'),
(120, 101, 201, 302, '8902000001202', 0, '2024-02-10'),
(120, 101, 202, 302, '8902000001299', 379, '2024-02-15'),
(121, 0, 202, 302, '8902000001211', 0, '2024-02-12'),
(121, 0, 203, 303, '8902000001212', 0, '2024-02-12'),
(130, 111, 311, 0, '8902000001301', 0, '2024-03-20')
GO
INSERT INTO MED_ITEM_EANCODE (MIE_ITEM_CODE, MIE_EANCODE, MIE_RATE) VALUES
(107, '8901000000701', 38),
(107, '8901000000702', 40),
(102, '8901000000201', 58)
GO
INSERT INTO med_unique_barcode (MUB_ID, MUB_ROW_ID, MUB_ITEM_CODE, MUB_BARCODEVALUE, MUB_STATUS, MUB_SELLING) VALUES
(1, 7, 106, 'UW0001', 'S', 1899),
(2, 7, 106, 'UW0002', 'A', 1899),
(3, 7, 106, 'UW0003', 'A', 1849),
(4, 7, 106, 'UW0004', 'A', 1899)
GO
INSERT INTO serialnoentry (BATCH_ROWID, ITEMID, SERIAL1, STATUS) VALUES
(8, 105, '350000000000011', 'A'),
(8, 105, '350000000000029', 'A'),
(8, 105, '350000000000037', 'S')
GO
INSERT INTO MED_DUPLICATE_VALIDATION (MDV_ID, MDV_SLNO, MDV_TABLE, MDV_MAIN_COL, MDV_REF_COL, MDV_TRANSACTION_NAME) VALUES
(1, 1, 'MED_ITEM_HDR', 'MIH_EANCODE', 'MIH_ITEM_CODE', 'Item Master'),
(1, 2, 'MED_ITEM_EANCODE', 'MIE_EANCODE', 'MIE_ITEM_CODE', 'Item Vs Eancode'),
(1, 3, 'MED_MATRIX_EXTN', 'MME_EANCODE', 'MME_ITEM_CODE', 'Matrix Extension'),
(1, 4, 'MED_MATRIX_EANCODE', 'MME_EANCODE', 'MME_ITEM_CODE', 'Matrix Vs Eancode')
GO
INSERT INTO med_Company (MC_ID, MC_NAME) VALUES
(1, 'Sunrise Retail Pvt Ltd'),
(2, 'Harbour Traders')
GO
INSERT INTO med_Division (MD_ID, MD_NAME, MD_COMPID) VALUES
(1, 'Retail', 1),
(2, 'Wholesale', 1),
(3, 'Harbour Retail', 2)
GO
INSERT INTO med_location (ML_ID, ML_NAME, ML_COMPID) VALUES
(1, 'Main Store', 1),
(2, 'Warehouse', 1),
(3, 'Harbour Store', 2)
GO
INSERT INTO med_mfr_mast (MMM_MFR_CODE, MMM_MFR_NAME) VALUES
(1, 'Acme Laboratories'),
(2, 'Zenith Corporation'),
(3, 'Nova Goods'),
(4, 'Urban Wear')
GO
-- Customer 6 is global (is_global 1) and not listed in the bulk update.
INSERT INTO MED_CUSTOMER_MAST (MCM_CUST_CODE, MCM_CUST_NAME, MCM_COMPID, MCM_DIVIID, MCM_CUST_ADDR1, MCM_CUST_ADDR2, MCM_PLACE, MCM_CUST_PIN,
    MCM_CUST_TEL, MCM_CUST_CREDIT_LIMIT, MCM_CREDIT_DAYS, MCM_CUST_CREDIT_BAL, MCM_AREA_CODE, MCM_CUST_STATUS, MCM_EMAIL, MCM_TYPE_CODE,
    MCM_GSTNO, MCM_STATE_CODE, MCM_REG_TYPE, MCM_PANNO, MCM_CUST_LOCATION, MCM_CUST_ID, MCM_LOCATION_TYPE, IS_GLOBAL) VALUES
(1, 'Walk-in Customer', 1, 1, 'Main Road', NULL, 'Chennai', '600001', '0441234567', 0, 0, 0, 1, 'A', NULL, 53, NULL, 33, 2, NULL, 0, 'C0001', 'LOCAL', 0),
(2, 'Green Pharmacy', 1, 1, '12 Lake View', 'Anna Nagar', 'Chennai', '600040', '9840011223', 50000, 30, 12500, 1, 'A', 'green@example.com', 53, '33AAACG1234F1Z5', 33, 1, 'AAACG1234F', 0, 'C0002', 'LOCAL', 0),
(3, 'City Clinic', 1, 2, '4 Hospital Road', NULL, 'Madurai', '625001', '9842233445', 25000, 15, 3000, 2, 'A', 'clinic@example.com', 53, NULL, 33, 2, NULL, 0, 'C0003', 'LOCAL', 0),
(4, 'Ravi Stores', 1, 1, '88 Bazaar Street', NULL, 'Bengaluru', '560002', '9880099887', 10000, 7, 0, 3, 'A', NULL, 53, '29ABCPR9876K1Z2', 29, 1, 'ABCPR9876K', 1, 'C0004', 'INTERSTATE', 0),
(5, 'Old Account', 1, 1, NULL, NULL, 'Chennai', NULL, NULL, 0, 0, 0, 1, 'I', NULL, 53, NULL, 33, 2, NULL, 0, 'C0005', 'LOCAL', 0),
(6, 'Head Office Account', 0, 0, 'HQ', NULL, 'Chennai', '600002', '0449876543', 0, 0, 0, 1, 'A', 'hq@example.com', 53, NULL, 33, 2, NULL, 0, 'C0006', 'LOCAL', 1)
GO
-- Distributor 5 is global and not listed in the bulk update.
INSERT INTO MED_DISTRIBUTOR_MAST (MDM_DIST_CODE, MDM_DIST_NAME, MDM_SHORT_NAME, MDM_DIST_ADDR1, MDM_DIST_PIN, MDM_DIST_TEL_OFF, MDM_CREDITS,
    MDM_DIST_CR_DAYS, MDM_BALANCE, MDM_COMPID, MDM_DIVIID, MDM_DIST_EMAIL_ID, MDM_CHEQUE_PREPARE_NAME, MDM_AREA_CODE, MDM_CURRENCY_ID,
    MDM_TAG, MDM_TYPE_CODE, MDM_PLACE, MDM_GSTNO, MDM_STATE_CODE, MDM_REG_TYPE, MDM_LOCATION, MDM_LOC_CODE, IS_GLOBAL) VALUES
(1, 'City Distributors', 'CITYDIST', '5 Market Lane', '600003', '0442223344', 200000, 30, 45000, 1, 1, 'city@example.com', 'City Distributors', 1, 1, 'A', 49, 'Chennai', '33AABCC1111D1Z1', 33, 1, 'LOCAL', 1, 0),
(2, 'State Traders', 'STATETR', '9 Industrial Estate', '560058', '0803334455', 150000, 45, 12000, 1, 1, 'state@example.com', 'State Traders', 2, 1, 'A', 49, 'Bengaluru', '29AABCS2222E1Z2', 29, 1, 'INTERSTATE', 2, 0),
(3, 'Global Imports', 'GLOBIMP', '1 Port Road', '600001', '0445556677', 500000, 60, 0, 1, 2, 'imports@example.com', 'Global Imports', 1, 2, 'A', 49, 'Chennai', NULL, 0, 0, 'IMPORT', 3, 0),
(4, 'Small Supplier', 'SMALLSUP', '3 Back Street', '625002', '9843344556', 20000, 15, 1500, 1, 1, NULL, 'Small Supplier', 2, 1, 'A', 49, 'Madurai', NULL, 33, 0, 'LOCAL', 4, 0),
(5, 'HQ Supplier', 'HQSUP', 'HQ', '600002', '0449876543', 0, 0, 0, 0, 0, NULL, 'HQ Supplier', 1, 1, 'A', 49, 'Chennai', NULL, 33, 0, 'LOCAL', 1, 1)
GO
INSERT INTO MED_DISTRIBUTOR_TYPE_MASTER (MDTM_DIST_CODE, MDTM_TYPE_CODE) VALUES
(1, 1),
(2, 1),
(3, 2),
(4, 1),
(5, 1)
GO
-- Stock movements in 2024 (the Quantity is negative for an issue).
INSERT INTO med_stock_trans (MSS_ID, MSS_TRAN_DATE, MSS_REF_NO, MSS_TRAN_TYPE, MSS_PARTY_NAME, MSS_ITEMCODE, MSS_ITEM_ROWID, MSS_UNQ_ID,
    MSS_QTY, MSS_PUR_RATE, MSS_SELLING, MSS_INVOICE, MSS_DIST_CODE, MSS_SMAN_NAME, MSS_COMPID, MSS_DIVIID, MSS_LOCAID,
    MSS_CAT1, MSS_CAT2, MSS_CAT3, MSS_CAT4) VALUES
(1, '2024-01-05', 'PUR-1001', 'Purchase', 'City Distributors', 101, 1, NULL, 60, 1.2, 2, 'CD/5512', 1, NULL, 1, 1, 1, 101, 0, 0, 401),
(2, '2024-01-05', 'PUR-1001', 'Purchase', 'City Distributors', 102, 4, NULL, 36, 45.5, 60, 'CD/5512', 1, NULL, 1, 1, 1, 102, 0, 0, 402),
(3, '2024-01-08', 'PUR-1002', 'Purchase', 'State Traders', 103, 5, NULL, 48, 30, 50, 'ST/0891', 2, NULL, 1, 1, 1, 103, 0, 0, 403),
(4, '2024-01-12', 'SAL-2001', 'Sales', 'Walk-in Customer', 101, 1, NULL, -10, 1.2, 2, 'INV-2001', NULL, 'Anita Rao', 1, 1, 1, 101, 0, 0, 401),
(5, '2024-01-20', 'SAL-2002', 'Sales', 'Green Pharmacy', 102, 4, NULL, -6, 45.5, 60, 'INV-2002', NULL, 'Bala Kumar', 1, 1, 1, 102, 0, 0, 402),
(6, '2024-02-02', 'PUR-1003', 'Purchase', 'City Distributors', 101, 2, NULL, 20, 1.25, 2, 'CD/5620', 1, NULL, 1, 1, 2, 101, 0, 0, 401),
(7, '2024-02-03', 'PUR-1004', 'Purchase', 'Small Supplier', 104, 6, NULL, 20, 150, 249, 'SS/044', 4, NULL, 1, 1, 1, 101, 202, 0, 403),
(8, '2024-02-05', 'PUR-1005', 'Purchase', 'Global Imports', 106, 7, 1, 1, 1200, 1899, 'GI/7001', 3, NULL, 1, 1, 1, 103, 0, 0, 403),
(9, '2024-02-05', 'PUR-1005', 'Purchase', 'Global Imports', 106, 7, 2, 1, 1200, 1899, 'GI/7001', 3, NULL, 1, 1, 1, 103, 0, 0, 403),
(10, '2024-02-05', 'PUR-1005', 'Purchase', 'Global Imports', 106, 7, 3, 1, 1200, 1849, 'GI/7001', 3, NULL, 1, 1, 1, 103, 0, 0, 403),
(11, '2024-02-05', 'PUR-1005', 'Purchase', 'Global Imports', 106, 7, 4, 1, 1200, 1899, 'GI/7001', 3, NULL, 1, 1, 1, 103, 0, 0, 403),
(12, '2024-02-10', 'PUR-1006', 'Purchase', 'Global Imports', 120, 11, NULL, 12, 180, 399, 'GI/7010', 3, NULL, 1, 1, 1, 101, 201, 301, 0),
(13, '2024-02-10', 'PUR-1006', 'Purchase', 'Global Imports', 120, 12, NULL, 10, 180, 399, 'GI/7010', 3, NULL, 1, 1, 1, 101, 202, 302, 0),
(14, '2024-02-10', 'PUR-1006', 'Purchase', 'Global Imports', 120, 14, NULL, 4, 180, 399, 'GI/7010', 3, NULL, 1, 1, 2, 101, 203, 303, 0),
(15, '2024-02-12', 'PUR-1007', 'Purchase', 'Global Imports', 121, 15, NULL, 14, 650, 1299, 'GI/7015', 3, NULL, 1, 1, 1, 0, 202, 302, 0),
(16, '2024-02-12', 'PUR-1007', 'Purchase', 'Global Imports', 121, 16, NULL, 10, 650, 1299, 'GI/7015', 3, NULL, 1, 1, 1, 0, 202, 303, 0),
(17, '2024-02-20', 'SAL-2003', 'Sales', 'Ravi Stores', 106, 7, 1, -1, 1200, 1899, 'INV-2003', NULL, 'Chitra Devi', 1, 1, 1, 103, 0, 0, 403),
(18, '2024-03-01', 'SAL-2004', 'Sales', 'Walk-in Customer', 120, 11, NULL, -2, 180, 399, 'INV-2004', NULL, 'Anita Rao', 1, 1, 1, 101, 201, 301, 0),
(19, '2024-03-01', 'SAL-2004', 'Sales', 'Walk-in Customer', 120, 12, NULL, -2, 180, 399, 'INV-2004', NULL, 'Anita Rao', 1, 1, 1, 101, 202, 302, 0),
(20, '2024-03-04', 'SAL-2005', 'Sales', 'City Clinic', 101, 1, NULL, -5, 1.2, 2, 'INV-2005', NULL, 'Bala Kumar', 1, 2, 1, 101, 0, 0, 401),
(21, '2024-03-10', 'SRT-3001', 'Sales Return', 'City Clinic', 101, 1, NULL, 5, 1.2, 2, 'SR-3001', NULL, 'Bala Kumar', 1, 2, 1, 101, 0, 0, 401),
(22, '2024-03-15', 'PRT-4001', 'Purchase Return', 'State Traders', 103, 5, NULL, -8, 30, 50, 'PR-4001', 2, NULL, 1, 1, 1, 103, 0, 0, 403),
(23, '2024-03-20', 'PUR-1008', 'Purchase', 'Global Imports', 130, 18, NULL, 7, 1100, 1999, 'GI/7030', 3, NULL, 1, 1, 1, 111, 311, 0, 0),
(24, '2024-04-02', 'PUR-1009', 'Purchase', 'Small Supplier', 107, 9, NULL, 100, 25, 40, 'SS/061', 4, NULL, 1, 2, 1, 103, 204, 0, 403),
(25, '2024-04-18', 'ADJ-5001', 'Stock Adjustment', NULL, 104, 6, NULL, -5, 150, 249, NULL, NULL, NULL, 1, 1, 1, 101, 202, 0, 403),
(26, '2024-05-06', 'PUR-1010', 'Purchase', 'City Distributors', 101, 3, NULL, 5, 1.2, 2, 'CD/5801', 1, NULL, 1, 1, 1, 101, 0, 0, 401),
(27, '2024-05-10', 'PUR-1011', 'Purchase', 'Global Imports', 105, 8, NULL, 5, 8000, 9999, 'GI/7050', 3, NULL, 1, 1, 1, 102, 203, 0, 403),
(28, '2024-06-01', 'PUR-1012', 'Purchase', 'Global Imports', 122, 17, NULL, 4, 500, 999, 'GI/7060', 3, NULL, 1, 1, 1, 0, 203, 302, 0),
(29, '2024-06-03', 'SAL-2006', 'Sales', 'Harbour Customer', 102, 4, NULL, -2, 45.5, 60, 'HB-0101', NULL, 'Esha Menon', 2, 3, 3, 102, 0, 0, 402)
GO
