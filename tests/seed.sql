-- The tests' own data, laid anew before they run. D is 2026-03-10.
TRUNCATE TALLYCOMPANY, TALLYNARRATION, TALLYSETTING, TALLYLEDGERROW;

INSERT INTO TALLYSETTING (TSC_PARAMID, CACC_DESC) VALUES ('TALLY_CASH', 'Cash'), ('TALLY_ADVANCE', 'Patient Advance');

INSERT INTO TALLYNARRATION (TNC_TYPE, TNC_NARRATION) VALUES
    ('OPCash', 'OP <FRMBILL>-<TOBILL> <BILLDATE>'),
    ('OPCredit', '<REFNO> <PATIENTID> <PATIENTNAME> <INSCUSTOMER>'),
    ('OPCollection', '<REFNO> <ACTBILLNO>'),
    ('IPCash', '<REFNO> <PATIENTID> <PATIENTNAME> <BILLDATE>'),
    ('IPCredit', '<REFNO> <PATIENTNAME> <INSCUSTOMER>'),
    ('AdvReceipt', '<REFNO> <PATIENTNAME> <SWIPEMACHINE> <BANKNAME>');

INSERT INTO TALLYCOMPANY (HO_CODE, TCC_COMPANYNAME) VALUES
    ('HOPEN', 'Old Books'), ('HOPEN', 'New Books'), ('HTYPES', 'Type Books'), ('HEMPTY', 'Empty Books'), ('HFAIL', 'Fail Books');

-- Opening the page: yesterday's row is listed, the one three days back is not.
INSERT INTO TALLYLEDGERROW (HO_CODE, VOUCHERTYPE, UNIQUEID, BILDATE, REFNO, TYP, ACCOUNTNAME, DEBIT, CREDIT, FRMBIL, TOBIL) VALUES
    ('HOPEN', 'OPCash', 'OPY', CURRENT_DATE - 1, 'RY', 'BIL', 'Cash', 10, 0, 'Y1', 'Y9'),
    ('HOPEN', 'OPCash', 'OPO', CURRENT_DATE - 3, 'RO', 'BIL', 'Cash', 10, 0, 'O1', 'O9');

-- One hospital's rows of every type on D.
INSERT INTO TALLYLEDGERROW (HO_CODE, VOUCHERTYPE, UNIQUEID, BILDATE, REFNO, TYP, ACCOUNTNAME, DEBIT, CREDIT, BNAME, INSTRUMENTNO,
        INSTRUMENTDATE, PATIENTID, PATIENTNAME, CUSTOMERNAME, SWIPEMACHINENAME, FRMBIL, TOBIL, ACTBILLNO) VALUES
    ('HTYPES', 'OPCash', 'OPC1', '2026-03-10', 'R1', 'BIL', 'Cash', 1500, 0, NULL, NULL, NULL, 'MRN1', 'Asha', NULL, NULL, 'B101', 'B180', NULL),
    ('HTYPES', 'OPCash', 'OPC1', '2026-03-10', 'R1', 'BIL', 'OP Consultation', 0, 1500, NULL, NULL, NULL, 'MRN1', 'Asha', NULL, NULL, 'B101', 'B180', NULL),
    ('HTYPES', 'OPCash', 'OPC2', '2026-03-10', 'R2', 'BIL', 'HDFC Bank', 800, 0, 'HDFC', 'CHQ1', '2026-03-09', 'MRN2', 'Binu', NULL, NULL, 'B181', 'B190', NULL),
    ('HTYPES', 'OPCash', 'OPC2', '2026-03-10', 'R2', 'BIL', 'OP Consultation', 0, 800, NULL, NULL, NULL, 'MRN2', 'Binu', NULL, NULL, 'B181', 'B190', NULL),
    ('HTYPES', 'OPCredit', 'OPR1', '2026-03-10', 'R3', 'BIL', 'Star Health', 2000, 0, NULL, NULL, NULL, 'MRN000012345', 'Asha', 'Star', NULL, NULL, NULL, NULL),
    ('HTYPES', 'OPCredit', 'OPR1', '2026-03-10', 'R3', 'BIL', 'OP Revenue', 0, 2000, NULL, NULL, NULL, 'MRN000012345', 'Asha', 'Star', NULL, NULL, NULL, NULL),
    ('HTYPES', 'OPCollection', 'OCL1', '2026-03-10', 'R4', 'COL', 'HDFC Bank', 700, 0, 'HDFC', 'NEFT9', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'A1'),
    ('HTYPES', 'OPCollection', 'OCL1', '2026-03-10', 'R4', 'COL', 'Star Health', 0, 700, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'A2'),
    ('HTYPES', 'IPCash', 'IPC1', '2026-03-10', 'R5', 'BIL', 'Cash', 5000, 0, NULL, NULL, NULL, 'IP12', 'Ravi', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'IPCash', 'IPC1', '2026-03-10', 'R5', 'BIL', 'IP Revenue', 0, 5000, NULL, NULL, NULL, 'IP12', 'Ravi', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'IPCredit', 'IPR1', '2026-03-10', 'R6', 'BIL', 'Star Health', 9000, 0, 'ICICI', 'CHQ7', '2026-03-08', 'IP13', 'Mala', 'Star', NULL, NULL, NULL, NULL),
    ('HTYPES', 'IPCredit', 'IPR1', '2026-03-10', 'R6', 'BIL', 'IP Revenue', 0, 9000, NULL, NULL, NULL, 'IP13', 'Mala', 'Star', NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV1', '2026-03-10', 'R7', 'ADV', 'Card Settlement', 500, 0, 'AXIS', 'T1', NULL, 'P1', 'Anu', NULL, 'POS1', NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV1', '2026-03-10', 'R7', 'ADV', 'Patient Advance', 0, 500, NULL, NULL, NULL, 'P1', 'Anu', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV2', '2026-03-10', 'R8', 'ADV', 'Card Settlement', 300, 0, 'AXIS', 'T2', NULL, 'P2', 'Bala', NULL, 'POS1', NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV2', '2026-03-10', 'R8', 'ADV', 'Patient Advance', 0, 300, NULL, NULL, NULL, 'P2', 'Bala', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV3', '2026-03-10', 'R9', 'ADV', 'Cash', 1000, 0, NULL, NULL, NULL, 'P3', 'Chitra', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV3', '2026-03-10', 'R9', 'ADV', 'Patient Advance', 0, 1000, NULL, NULL, NULL, 'P3', 'Chitra', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV4', '2026-03-10', 'R10', 'REF', 'Patient Advance', 200, 0, NULL, NULL, NULL, 'P4', 'Devi', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV4', '2026-03-10', 'R10', 'REF', 'Cash', 0, 200, NULL, NULL, NULL, 'P4', 'Devi', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV5', '2026-03-10', 'R11', 'ADV', 'Cash', 100, 0, NULL, NULL, NULL, 'P5', 'Esha', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV5', '2026-03-10', 'R11', 'ADV', 'Cash', 200, 0, NULL, NULL, NULL, 'P5', 'Esha', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV5', '2026-03-10', 'R11', 'ADV', 'Patient Advance', 0, 300, NULL, NULL, NULL, 'P5', 'Esha', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV6', '2026-03-10', 'R12', 'REF', 'Cash', 0, 150, NULL, NULL, NULL, 'P6', 'Gita', NULL, NULL, NULL, NULL, NULL),
    ('HTYPES', 'AdvReceipt', 'ADV6', '2026-03-10', 'R12', 'REF', 'Patient Advance', 150, 0, NULL, NULL, NULL, 'P6', 'Gita', NULL, NULL, NULL, NULL, NULL);

-- A listing that fails: the OP Credit row has no REFNO.
INSERT INTO TALLYLEDGERROW (HO_CODE, VOUCHERTYPE, UNIQUEID, BILDATE, REFNO, TYP, ACCOUNTNAME, DEBIT, CREDIT, PATIENTID, PATIENTNAME) VALUES
    ('HFAIL', 'OPCash', 'FOP1', '2026-03-10', 'RF1', 'BIL', 'Cash', 100, 0, 'F1', 'Hari'),
    ('HFAIL', 'OPCredit', 'FCR1', '2026-03-10', NULL, 'BIL', 'Star Health', 100, 0, 'F1', 'Hari');

-- The listing's filters: type, hospital and both ends of the range D to D + 1.
INSERT INTO TALLYLEDGERROW (HO_CODE, VOUCHERTYPE, UNIQUEID, BILDATE, ACCOUNTNAME) VALUES
    ('HBLL', 'OPCash', 'BEFORE', '2026-03-09', 'Cash'), ('HBLL', 'OPCash', 'FIRST', '2026-03-10', 'Cash'),
    ('HBLL', 'OPCash', 'LAST', '2026-03-11', 'Cash'), ('HBLL', 'OPCash', 'AFTER', '2026-03-12', 'Cash'),
    ('HBLL', 'IPCash', 'OTHERTYPE', '2026-03-10', 'Cash'), ('HOTHER', 'OPCash', 'OTHERHOSPITAL', '2026-03-10', 'Cash');
