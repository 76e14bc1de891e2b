-- Tables of the Tally XML generator, created if absent.

CREATE TABLE IF NOT EXISTS HOSPITAL (
    HO_CODE varchar(20) PRIMARY KEY,
    HOSPITALDECIMAL integer NOT NULL DEFAULT 2
);
-- The page reads the first hospital on every request.
INSERT INTO HOSPITAL (HO_CODE, HOSPITALDECIMAL) VALUES ('HO1', 2) ON CONFLICT DO NOTHING;

CREATE TABLE IF NOT EXISTS TALLYCOMPANY (
    TC_ID serial PRIMARY KEY,
    HO_CODE varchar(20) NOT NULL,
    TCC_COMPANYNAME varchar(200) NOT NULL
);

-- Narration templates per voucher type, with placeholders such as <BILLDATE> and <REFNO>.
CREATE TABLE IF NOT EXISTS TALLYNARRATION (
    TNC_ID serial PRIMARY KEY,
    TNC_TYPE varchar(30) NOT NULL,
    TNC_NARRATION varchar(1000)
);

-- Ledger names of TALLY_CASH, TALLY_ADVANCE, TALLY_DISCOUNT, TALLY_CAUTIONDEPOSIT, TALLY_WRITEOFF.
CREATE TABLE IF NOT EXISTS TALLYSETTING (
    TSC_PARAMID varchar(40) PRIMARY KEY,
    CACC_DESC varchar(200) NOT NULL
);

-- Accounting rows per hospital and voucher type (OPCash, OPCredit, OPCollection, IPCash,
-- IPCredit, IPCollection, AdvReceipt, CautionAdvance).
CREATE TABLE IF NOT EXISTS TALLYLEDGERROW (
    ID serial PRIMARY KEY,
    HO_CODE varchar(20) NOT NULL,
    VOUCHERTYPE varchar(30) NOT NULL,
    UNIQUEID varchar(50) NOT NULL,
    BILDATE date NOT NULL,
    REFNO varchar(50),
    TYP varchar(20),
    ACCOUNTNAME varchar(200) NOT NULL,
    DEBIT numeric(18, 2) NOT NULL DEFAULT 0,
    CREDIT numeric(18, 2) NOT NULL DEFAULT 0,
    BNAME varchar(200),
    INSTRUMENTNO varchar(50),
    INSTRUMENTDATE date,
    PATIENTID varchar(50),
    PATIENTNAME varchar(200),
    CUSTOMERNAME varchar(200),
    SWIPEMACHINENAME varchar(200),
    FRMBIL varchar(50),
    TOBIL varchar(50),
    ACTBILLNO varchar(50)
);
