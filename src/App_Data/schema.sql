-- The hospital database in its plainest form for SQLite: only the tables and columns that the
-- portal's data classes read and write. Columns that the page reads without a DBNull check are
-- NOT NULL. Dates are stored as text, 'yyyy-MM-dd HH:mm:ss'.

-- One row: HSN_APPMODE is 0 when the hospital books by slot, any other value when by token.
CREATE TABLE HOSPITALSETTINGS (
    HSN_APPMODE INTEGER NOT NULL
);

-- One row a hospital (PSC_MHCODE); PSN_APPAMOUNT is the amount the patient pays.
CREATE TABLE PORTALSETTINGS (
    PSC_MHCODE TEXT NOT NULL PRIMARY KEY,
    PSN_APPAMOUNT NUMERIC,
    PSC_OPCNTRCODE TEXT NOT NULL,
    PSC_ADVCODE TEXT,
    PSN_ADVFEE NUMERIC NOT NULL,
    PSC_CONCODE TEXT,
    PSN_CONFEE NUMERIC NOT NULL
);

CREATE TABLE OPCOUNTER (
    CN_MHCODE TEXT NOT NULL,
    CN_CODE TEXT NOT NULL,
    BL_CODE TEXT
);

CREATE TABLE PORTALUSER (
    PUN_SLNO INTEGER NOT NULL PRIMARY KEY,
    PUC_EMAIL TEXT,
    PUC_MOBILE TEXT
);

CREATE TABLE PATIENT (
    PTC_PTNO TEXT NOT NULL PRIMARY KEY,
    PTC_PTNAME TEXT NOT NULL,
    PTD_DOB DATETIME,
    PTC_SEX TEXT
);

CREATE TABLE DOCTOR (
    DOC_CODE TEXT NOT NULL PRIMARY KEY,
    DOC_NAME TEXT,
    SPC_DESC TEXT
);

-- ApBk_CAppDate is the appointment date as text, dd/MM/yyyy. The last four columns hold the
-- payment's status, the gateway's reference, its reason and the cancel flag.
CREATE TABLE APPBOOKING (
    ApBk_Slno INTEGER NOT NULL,
    ApBk_MhCode TEXT NOT NULL,
    ApBk_PtNo TEXT NOT NULL,
    ApBk_PtName TEXT NOT NULL,
    ApBk_PtAddress TEXT,
    ApBk_PtMobile TEXT NOT NULL,
    ApBk_DoctorCode TEXT NOT NULL,
    ApBk_AppDate DATETIME,
    ApBk_CAppDate TEXT NOT NULL,
    ApBk_AppFrom DATETIME NOT NULL,
    ApBk_AppToken INTEGER NOT NULL,
    ApBk_PayStatus TEXT,
    ApBk_RefNumber TEXT,
    ApBk_Response TEXT,
    ApBk_Cancel TEXT,
    PRIMARY KEY (ApBk_Slno, ApBk_MhCode)
);
