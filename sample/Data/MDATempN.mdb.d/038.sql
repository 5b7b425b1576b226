-- 038 ZALVERIX5 (ITR-5 generator): firms Z5A2019-20 (XML, AY 2019-20), Z5B2016-17 (XML, AY 2016-17, with
-- advance tax, TDS and TDS on property sale), Z5C2021-22 (JSON). Only the tables and columns its code reads.
CREATE TABLE IF NOT EXISTS table1 (code TEXT, filename TEXT);
CREATE TABLE IF NOT EXISTS ret_fassets (code TEXT);
CREATE TABLE IF NOT EXISTS ret_cfloss (code TEXT);
CREATE TABLE IF NOT EXISTS ret_prevloss (code TEXT);
CREATE TABLE IF NOT EXISTS ret_fbt (code TEXT);
CREATE TABLE IF NOT EXISTS ret_eret (code TEXT);
CREATE TABLE IF NOT EXISTS zalverix_firm (code TEXT);
ALTER TABLE ret_taxes ADD COLUMN nat_payment TEXT;
ALTER TABLE ret_taxes ADD COLUMN circle TEXT;
ALTER TABLE ret_1 ADD COLUMN area1 TEXT;
INSERT INTO ret_1 (code, assyr, pan, dob, status, q_rep, ass_name, add1, add5, add6, pincode, mobile, email, ward, r_sec, ori_rev, q_resident, ver_place, ver_date, ver_name, ver_capa) VALUES
 ('Z5A2019-20', '2019-20', 'AAFZA5001A', '01/04/2001', '2', '2', 'Zenith Associates', '12 Mall Road', 'Shimla', 'HIMACHAL PRADESH', '171001', '9816000001', 'zenith@example.com', 'Ward 1', '11', '1', '1', 'Shimla', '30/09/2019', 'Asha Verma', 'PARTNER'),
 ('Z5B2016-17', '2016-17', 'AAFZB5002B', '15/06/2005', '2', '2', 'Bluebell Traders', '4 Lake View', 'Bhopal', 'MADHYA PRADESH', '462001', '9826000002', 'bluebell@example.com', 'Ward 2', '11', '1', '1', 'Bhopal', '30/09/2016', 'Ravi Sen', 'PARTNER'),
 ('Z5C2021-22', '2021-22', 'AAFZC5003C', '10/10/2010', '2', '2', 'Cedar Partners', '9 Hill Street', 'Ooty', 'TAMILNADU', '643001', '9843000003', 'cedar@example.com', 'Ward 3', '11', '1', '1', 'Ooty', '30/09/2021', 'Mala Iyer', 'PARTNER');
INSERT INTO efile (code, type, pass) VALUES ('Z5A2019-20', 'USER', 'z5a-pass'), ('Z5B2016-17', 'USER', 'z5b-pass');
INSERT INTO ret_taxes (code, d_type, srno, bsr_bank, date_dep, sno_chal, bank_amt) VALUES ('Z5B2016-17', 'ADVTAX', 1, '0240001', '15/12/2015', '00417', '25000');
INSERT INTO ret_taxes (code, d_type, srno, bank_amt, last_amt, circle, tan, utn, name_bank, year, nat_payment) VALUES
 ('Z5B2016-17', 'TDS', 2, '3000', '3000', '0', 'BPLB01234C', 'UT0001', 'Lake Bank', '2015', 'Interest'),
 ('Z5B2016-17', 'TDS', 3, '20000', '20000', '0', 'AAAPB5678Q', 'UT0002', 'Property Buyer', '2015', 'Sale of Property');
ALTER TABLE ret_1 ADD COLUMN area2 TEXT;
ALTER TABLE ret_1 ADD COLUMN area3 TEXT;
ALTER TABLE ret_1 ADD COLUMN area4 TEXT;
ALTER TABLE ret_1 ADD COLUMN r_secfbt TEXT;
ALTER TABLE ret_1 ADD COLUMN q_44aa TEXT;
ALTER TABLE ret_1 ADD COLUMN q_92e TEXT;
ALTER TABLE ret_1 ADD COLUMN nat_oth TEXT;
INSERT INTO zalverix_1 (code, fig_pgbp, fig_hp, fig_other, fig_gti, fig_ti, fig_ded, fig_tax3, fig_cess, fig_totaltax, fig_bal_tax, fig_totaltax_intt, fig_taxpayable, fig_adv, fig_tds, fig_taxpaid, fig_refund, bank_acc_no, bank_micr, bank_acc_type) VALUES
 ('Z5A2019-20', '0', '0', '400000', '400000', '400000', '0', '120000', '4800', '124800', '124800', '124800', '0', '100000', '24800', '124800', '0', '501001234567', 'HDFC0000123', '1'),
 ('Z5B2016-17', '0', '0', '300000', '300000', '300000', '0', '90000', '2700', '92700', '92700', '92700', '44700', '25000', '23000', '48000', '0', '601007654321', 'SBIN0000456', '1'),
 ('Z5C2021-22', '0', '0', '200000', '200000', '200000', '0', '60000', '2400', '62400', '62400', '62400', '62400', '0', '0', '0', '0', '701001112223', 'ICIC0000789', '1');
ALTER TABLE zalverix_1 ADD COLUMN fig_88e TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_after88e TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_bal_loss TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_bf_loss_set TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_cf_loss TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_fbt_refund TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_fbt_tax_paid TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_mat1 TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_mat2 TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_other_other TEXT;
ALTER TABLE zalverix_1 ADD COLUMN fig_other_race TEXT;
ALTER TABLE ret_1 ADD COLUMN date1 TEXT;
ALTER TABLE efile ADD COLUMN a2 TEXT;
ALTER TABLE efile ADD COLUMN a3 TEXT;
ALTER TABLE efile ADD COLUMN new3 TEXT;
ALTER TABLE efile ADD COLUMN new4 TEXT;
ALTER TABLE efile ADD COLUMN new5 TEXT;
ALTER TABLE efile ADD COLUMN new6 TEXT;
ALTER TABLE efile ADD COLUMN tottxt2 TEXT;
ALTER TABLE efile ADD COLUMN ttt TEXT;
ALTER TABLE efile ADD COLUMN txt15 TEXT;
ALTER TABLE efile ADD COLUMN txt16 TEXT;
ALTER TABLE efile ADD COLUMN txt17 TEXT;
ALTER TABLE efile ADD COLUMN txt18 TEXT;
ALTER TABLE efile ADD COLUMN txt19 TEXT;
ALTER TABLE efile ADD COLUMN txt20 TEXT;
ALTER TABLE ret_fassets ADD COLUMN "desc" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN pslno REAL;
ALTER TABLE ret_taxauditnew ADD COLUMN fig TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN xmlhead TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN headbreak TEXT;
INSERT INTO ret_cgain (code) VALUES ('Z5A2019-20'), ('Z5B2016-17'), ('Z5C2021-22');

INSERT INTO efile (code, type, num1, num8) VALUES ('Z5C2021-22', 'Cap2014_3', '0', '0');
INSERT INTO ret_dep1 (code, d_type, name, "add", city, state, pin, descr, fig_1, fig_11) VALUES
 ('Z5C2021-22', 'PART', 'Mala Iyer', '9 Hill Street', 'Ooty', 'TAMILNADU', '643001', 'AAAPI1111M', '60', ''),
 ('Z5C2021-22', 'PART', 'Kiran Rao', '2 Lake Road', 'Ooty', 'TAMILNADU', '643001', 'AAAPR2222K', '40', '');
-- An 80G category whose amount was entered as 0.00: it passes fig_1 <> '0', so Schedule80G gets the category
-- with its totals and no donee.
INSERT INTO ret_dep1 (code, d_type, fig_1, fig_3) VALUES ('Z5A2019-20', '80GA', '0.00', '0');
-- Z5A2019-20's nature of business (PartA_GEN2 NatOfBus).
INSERT INTO ret_dep1 (code, d_type, slno, fig_1, descr) VALUES ('Z5A2019-20', 'NAT', 1, '0102', 'Asha & Sons');



INSERT INTO ret_misc (code) VALUES ('Z5A2019-20'), ('Z5B2016-17'), ('Z5C2021-22');

UPDATE ret_cgain SET fig_l1 = '0', fig_l1_1 = '0', fig_l1_2 = '0', fig_l1_3 = '0', fig_l1_4 = '0', fig_l1_5 = '0', fig_l1_c = '0', fig_l2 = '0', fig_l3 = '0', fig_l4 = '0', fig_s1 = '0', fig_s1_1 = '0', fig_s1_2 = '0', fig_s1_3 = '0', fig_s1_4 = '0', fig_s1_5 = '0', fig_s1_c = '0', fig_s2 = '0', fig_s3 = '0', fig_s4 = '0' WHERE code LIKE 'Z5%';
ALTER TABLE ret_taxauditnew ADD COLUMN descr1 TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN descr3 TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN descr4 TEXT;
-- Balance sheet rows the F_BSXML pass turns into PARTA_BS (the totals close FundSrc and FundApply and
-- open NoBooksOfAccBS; the row after TotFundApply is skipped), and for AY 2019-20 the PL head that
-- F_BSXML_2019 opens PARTA_PL with, then a P&L whose NoBooksOfAccPL (opened after PartnerAccBalTrf, the row
-- after it skipped) has no GrossReceipt/GrossReceiptPrf row.
INSERT INTO ret_taxauditnew (code, d_type, slno, pslno, xmlhead, fig, headbreak, figure) VALUES
 ('Z5A2019-20', 'BS_5', 1, 1, 'TotFundSrc', '0', '0', '0'), ('Z5A2019-20', 'BS_5', 2, 2, 'TotFundApply', '0', '0', '0'),
 ('Z5A2019-20', 'BS_5', 3, 3, 'NoBooksOfAccBS', '1', '0', '0'), ('Z5A2019-20', 'PL_5', 1, 1, 'PARTA_PL', '1', '0', '0'),
 ('Z5A2019-20', 'PL_5', 2, 2, 'CreditsToPL', '1', '0', '0'), ('Z5A2019-20', 'PL_5', 3, 3, 'TotRevenueFrmOperations', '0', '0', '0'),
 ('Z5A2019-20', 'PL_5', 4, 4, 'TotCreditsToPL', '0', '0', '0'), ('Z5A2019-20', 'PL_5', 5, 5, 'PBT', '0', '0', '0'),
 ('Z5A2019-20', 'PL_5', 6, 6, 'PartnerAccBalTrf', '0', '0', '0'), ('Z5A2019-20', 'PL_5', 7, 7, 'NoBooksOfAccPL', '1', '0', '0'),
 ('Z5A2019-20', 'PL_5', 8, 8, 'TotBusinessProfession', '0', '0', '0'),
 ('Z5B2016-17', 'BS_5', 1, 1, 'TotFundSrc', '0', '0', '0'), ('Z5B2016-17', 'BS_5', 2, 2, 'TotFundApply', '0', '0', '0'),
 ('Z5B2016-17', 'BS_5', 3, 3, 'NoBooksOfAccBS', '1', '0', '0');
-- Z5D2019-20, Z5E2019-20 and Z5F2019-20: copies of Z5A2019-20. Z5D has a P&L disallowance row in ret_pgbp and
-- no PGBP_FI row (no salary/interest split); Z5E's profits carry paise (150000.10 + 25000.20 = 175000.30); Z5F
-- sets a house-property loss off against 15% short-term gains, its CYLA_1 row leaving the business-loss num3 empty.
CREATE TEMP TABLE z5 AS SELECT * FROM ret_1 WHERE code = 'Z5A2019-20';
UPDATE z5 SET code = 'Z5D2019-20', pan = 'AAFZD5004D', ass_name = 'Daisy Traders';
INSERT INTO ret_1 SELECT * FROM z5;
UPDATE z5 SET code = 'Z5E2019-20', pan = 'AAFZE5005E', ass_name = 'Elm Traders';
INSERT INTO ret_1 SELECT * FROM z5;
UPDATE z5 SET code = 'Z5F2019-20', pan = 'AAFZF5006F', ass_name = 'Fern Traders';
INSERT INTO ret_1 SELECT * FROM z5; DROP TABLE z5;
CREATE TEMP TABLE z5 AS SELECT * FROM zalverix_1 WHERE code = 'Z5A2019-20';
UPDATE z5 SET code = 'Z5D2019-20';
INSERT INTO zalverix_1 SELECT * FROM z5;
UPDATE z5 SET code = 'Z5F2019-20';
INSERT INTO zalverix_1 SELECT * FROM z5;
UPDATE z5 SET code = 'Z5E2019-20', fig_pgbp = '175000.30', fig_3i = '150000.10', fig_3ii = '25000.20';
INSERT INTO zalverix_1 SELECT * FROM z5; DROP TABLE z5;
CREATE TEMP TABLE z5 AS SELECT * FROM ret_cgain WHERE code = 'Z5A2019-20';
UPDATE z5 SET code = 'Z5D2019-20'; INSERT INTO ret_cgain SELECT * FROM z5;
UPDATE z5 SET code = 'Z5E2019-20'; INSERT INTO ret_cgain SELECT * FROM z5;
UPDATE z5 SET code = 'Z5F2019-20'; INSERT INTO ret_cgain SELECT * FROM z5; DROP TABLE z5;
CREATE TEMP TABLE z5 AS SELECT * FROM ret_taxauditnew WHERE code = 'Z5A2019-20';
UPDATE z5 SET code = 'Z5D2019-20'; INSERT INTO ret_taxauditnew SELECT * FROM z5;
UPDATE z5 SET code = 'Z5E2019-20'; INSERT INTO ret_taxauditnew SELECT * FROM z5;
UPDATE z5 SET code = 'Z5F2019-20'; INSERT INTO ret_taxauditnew SELECT * FROM z5; DROP TABLE z5;
INSERT INTO efile (code, type, pass) VALUES ('Z5D2019-20', 'USER', 'z5d-pass'), ('Z5E2019-20', 'USER', 'z5e-pass'), ('Z5F2019-20', 'USER', 'z5f-pass');
INSERT INTO ret_misc (code) VALUES ('Z5D2019-20'), ('Z5E2019-20'), ('Z5F2019-20');
INSERT INTO ret_pgbp (code, fig_23, fig_24) VALUES ('Z5D2019-20', '5000', '5000');
INSERT INTO ret_curloss (code) VALUES ('Z5F2019-20');
UPDATE ret_curloss SET fig_1_1 = '0', fig_1_3 = '0', fig_1_4 = '0', fig_1_5 = '0', fig_2_1 = '0', fig_2_2 = '0',
fig_2_4 = '0', fig_2_5 = '0', fig_3_1 = '0', fig_3_2 = '0', fig_3_4 = '0', fig_3_5 = '0', fig_4_1 = '0',
fig_4_2 = '0', fig_4_4 = '0', fig_4_5 = '0', fig_5_1 = '0', fig_5_2 = '0', fig_5_3 = '0', fig_5_5 = '0',
fig_8700 = '0', fig_8705 = '0', fig_8710 = '0', fig_loss_2 = '0', fig_loss_3 = '0', fig_loss_4 = '0',
fig_sal_1 = '0', fig_sal_2 = '0', fig_sal_4 = '0', fig_sal_5 = '0', fig_totalloss_2 = '0',
fig_totalloss_3 = '0', fig_totalloss_4 = '0', fig_2_3 = '0', fig_3_3 = '0', fig_4_3 = '0', fig_sp35_1 = '0',
fig_sp35_2 = '0', fig_sp35_3 = '0', fig_sp35_4 = '0', fig_sp35_5 = '0', fig_sp_1 = '0', fig_sp_2 = '0',
fig_sp_3 = '0', fig_sp_4 = '0', fig_sp_5 = '0' WHERE code = 'Z5F2019-20';
INSERT INTO efile (code, type, num1, num2, num4, num5, num6) VALUES ('Z5F2019-20', 'CYLA_1', '50000', '10000', '0', '40000', 'A');
-- Firm Z5HC2019-20 (XML, AY 2019-20), laid out as Z5A2019-20, with a MAT computation (ret_mat) and no
-- MAT credit rows, a 15% short-term gain on equity shares (NCAP1/NCAP2) and
-- Firms Z5HC2019-20 and Z5HD2019-20 (XML, AY 2019-20), laid out as Z5A2019-20, with a MAT computation
-- (ret_mat). Z5HC2019-20 has no MAT credit rows, a 15% short-term gain on equity shares (NCAP1/NCAP2) and
-- no brought-forward set-off row, specified-business income (SP35), a GST turnover row without GSTIN beside
-- one with it, and a goods vehicle (44AE) whose holding period was left empty. Z5HD2019-20 has MAT credit
-- rows (MATC) of two earlier years and the current one.
INSERT INTO ret_1 (code, assyr, pan, dob, status, q_rep, ass_name, add1, add5, add6, pincode, mobile, email, ward, r_sec, ori_rev, q_resident, ver_place, ver_date, ver_name, ver_capa) VALUES
 ('Z5HC2019-20', '2019-20', 'AAFZH5011H', '01/04/2003', '2', '2', 'Harbour Associates', '5 Quay Road', 'Kochi', 'KERALA', '682001', '9847000011', 'harbour@example.com', 'Ward 4', '11', '1', '1', 'Kochi', '30/09/2019', 'Anil Das', 'PARTNER'),
 ('Z5HD2019-20', '2019-20', 'AAFZH5012H', '01/04/2004', '2', '2', 'Hilltop Associates', '7 Ridge Road', 'Dehradun', 'UTTARAKHAND', '248001', '9837000012', 'hilltop@example.com', 'Ward 5', '11', '1', '1', 'Dehradun', '30/09/2019', 'Meera Joshi', 'PARTNER');
INSERT INTO efile (code, type, pass) VALUES ('Z5HC2019-20', 'USER', 'z5hc-pass'), ('Z5HD2019-20', 'USER', 'z5hd-pass');
INSERT INTO zalverix_1 (code, fig_pgbp, fig_hp, fig_other, fig_gti, fig_ti, fig_ded, fig_tax3, fig_cess, fig_totaltax, fig_bal_tax, fig_totaltax_intt, fig_taxpayable, fig_adv, fig_tds, fig_taxpaid, fig_refund, bank_acc_no, bank_micr, bank_acc_type) VALUES
 ('Z5HC2019-20', '0', '0', '400000', '400000', '400000', '0', '120000', '4800', '124800', '124800', '124800', '0', '100000', '24800', '124800', '0', '501001234568', 'HDFC0000124', '1'),
 ('Z5HD2019-20', '0', '0', '400000', '400000', '400000', '0', '120000', '4800', '124800', '124800', '124800', '0', '100000', '24800', '124800', '0', '501001234569', 'HDFC0000125', '1');
INSERT INTO ret_cgain (code) VALUES ('Z5HC2019-20'), ('Z5HD2019-20');
UPDATE ret_cgain SET fig_l1 = '0', fig_l1_1 = '0', fig_l1_2 = '0', fig_l1_3 = '0', fig_l1_4 = '0', fig_l1_5 = '0', fig_l1_c = '0', fig_l2 = '0', fig_l3 = '0', fig_l4 = '0', fig_s1 = '0', fig_s1_1 = '0', fig_s1_2 = '0', fig_s1_3 = '0', fig_s1_4 = '0', fig_s1_5 = '0', fig_s1_c = '0', fig_s2 = '0', fig_s3 = '0', fig_s4 = '0' WHERE code LIKE 'Z5H%';
INSERT INTO ret_misc (code) VALUES ('Z5HC2019-20'), ('Z5HD2019-20');
INSERT INTO ret_taxauditnew (code, d_type, slno, pslno, xmlhead, fig, headbreak, figure)
 SELECT 'Z5HC2019-20', d_type, slno, pslno, xmlhead, fig, headbreak, figure FROM ret_taxauditnew WHERE code = 'Z5A2019-20'
 UNION ALL SELECT 'Z5HD2019-20', d_type, slno, pslno, xmlhead, fig, headbreak, figure FROM ret_taxauditnew WHERE code = 'Z5A2019-20';
INSERT INTO ret_mat (code, fig_3, fig_4a, fig_4b, fig_4i, fig_6, fig_7, fig_matc_4, fig_matc_5, fig_matc_7, fig_matc_8, fig_matc_9) VALUES
 ('Z5HC2019-20', '500000', '0', '0', '0', '500000', '92500', '120000', '92500', '0', '0', '0'),
 ('Z5HD2019-20', '500000', '0', '0', '0', '500000', '92500', '120000', '92500', '0', '0', '0');
INSERT INTO efile (code, type, txt1, txt2, txt3, num1) VALUES
 ('Z5HC2019-20', 'NCAP1', '150000', '100000', '0', '0'),
 ('Z5HC2019-20', 'NCAP2', '100000', '50000', '0', '50000');
INSERT INTO efile (code, type, txt1, txt2) VALUES ('Z5HC2019-20', 'GSTR', '32AAFZH5011H1Z5', '350000'), ('Z5HC2019-20', 'GSTR', NULL, NULL);
INSERT INTO efile (code, type, txt1, txt2, txt3, txt4, txt5) VALUES ('Z5HC2019-20', 'VEHTN', 'KL07AB1234', 'OWN', '12', NULL, '90000');
INSERT INTO efile (code, type, txt2, txt3, num3) VALUES ('Z5HC2019-20', 'SP35', '0', '0', '40000');
INSERT INTO efile (code, type, txt1, num1, num2, num3, txt2, txt3) VALUES
 ('Z5HD2019-20', 'MATC', '2017-18', '1', '30000', '10000', '', '20000'),
 ('Z5HD2019-20', 'MATC', '2018-19', '2', '15000', '5000', '', '10000'),
 ('Z5HD2019-20', 'MATC', '2019-20', '3', '0', '0', '', '0');

-- Z5D2021-22 (JSON): a firm with no partner rows whose 80P deduction has no SCH80P_2J amounts row.
-- Z5E2021-22 (JSON): a partner whose name holds double quotes and whose status (fig_11) was never entered.
INSERT INTO ret_1 (code, assyr, pan, dob, status, q_rep, ass_name, add1, add5, add6, pincode, mobile, email, ward, r_sec, ori_rev, q_resident, ver_place, ver_date, ver_name, ver_capa) VALUES
 ('Z5D2021-22', '2021-22', 'AAFZD5004D', '01/05/2012', '2', '2', 'Deodar Growers', '5 Mill Road', 'Anand', 'GUJARAT', '388001', '9825000004', 'deodar@example.com', 'Ward 4', '11', '1', '1', 'Anand', '30/09/2021', 'Nita Shah', 'PARTNER'),
 ('Z5E2021-22', '2021-22', 'AAFZE5005E', '01/06/2013', '2', '2', 'Elm Traders', '7 Fort Lane', 'Mysuru', 'KARNATAKA', '570001', '9845000005', 'elm@example.com', 'Ward 5', '11', '1', '1', 'Mysuru', '30/09/2021', 'Ravi Rao', 'PARTNER');
INSERT INTO zalverix_1 (code, fig_pgbp, fig_hp, fig_other, fig_gti, fig_ti, fig_ded, fig_tax3, fig_cess, fig_totaltax, fig_bal_tax, fig_totaltax_intt, fig_taxpayable, fig_adv, fig_tds, fig_taxpaid, fig_refund, bank_acc_no, bank_micr, bank_acc_type) VALUES
 ('Z5D2021-22', '0', '0', '100000', '100000', '100000', '0', '30000', '1200', '31200', '31200', '31200', '31200', '0', '0', '0', '0', '801002223334', 'HDFC0000321', '1'),
 ('Z5E2021-22', '0', '0', '100000', '100000', '100000', '0', '30000', '1200', '31200', '31200', '31200', '31200', '0', '0', '0', '0', '901003334445', 'SBIN0000654', '1');
INSERT INTO ret_cgain (code) VALUES ('Z5D2021-22'), ('Z5E2021-22');
UPDATE ret_cgain SET fig_l1 = '0', fig_l1_1 = '0', fig_l1_2 = '0', fig_l1_3 = '0', fig_l1_4 = '0', fig_l1_5 = '0', fig_l1_c = '0', fig_l2 = '0', fig_l3 = '0', fig_l4 = '0', fig_s1 = '0', fig_s1_1 = '0', fig_s1_2 = '0', fig_s1_3 = '0', fig_s1_4 = '0', fig_s1_5 = '0', fig_s1_c = '0', fig_s2 = '0', fig_s3 = '0', fig_s4 = '0' WHERE code IN ('Z5D2021-22', 'Z5E2021-22');
INSERT INTO ret_misc (code) VALUES ('Z5D2021-22'), ('Z5E2021-22');
INSERT INTO efile (code, type, num1, num8) VALUES ('Z5D2021-22', 'Cap2014_3', '0', '0'), ('Z5E2021-22', 'Cap2014_3', '0', '0');
INSERT INTO efile (code, type, txt1, txt14) VALUES ('Z5D2021-22', 'SCH80P_1J', '50000', '50000');
INSERT INTO ret_dep1 (code, d_type, slno, name, "add", city, state, pin, descr, fig_1) VALUES
 ('Z5E2021-22', 'PART', 1, 'Ravi "Raju" Rao', '7 Fort Lane', 'Mysuru', 'KARNATAKA', '570001', 'AAAPR3333R', '100');
INSERT INTO efile (code, type, num1, txt1, txt2, txt3, num2) VALUES ('Z5D2021-22', 'L_2015_DEEM', '1', '2019-20', '54B', '2018', '20000');
-- Z5D2021-22: a 112A entry (first slot) whose tax of 500 is below the 1000 of its pass-through 112A gain of 10000
-- (APTIINC num4) (ScheduleSI).
UPDATE ret_misc SET sec_1 = '112A', rate_1 = '10', amtin_1 = '50000', amttax_1 = '500' WHERE code = 'Z5D2021-22';
INSERT INTO efile (code, type, num4) VALUES ('Z5D2021-22', 'APTIINC', '10000');
-- Z5F2025-26 (JSON, AY 2025-26): an STT-paid short-term gain before 23 July 2024 with a loss under section 94(7)
-- added back (consideration 150000, cost 100000, loss 5000); the DateCG rows and a zero ret_curloss row that
-- the writers of that year read; no bond sale (no Cap2014_3 row).
INSERT INTO ret_1 (code, assyr, pan, dob, status, q_rep, ass_name, add1, add5, add6, pincode, mobile, email, ward, r_sec, ori_rev, q_resident, ver_place, ver_date, ver_name, ver_capa) VALUES
 ('Z5F2025-26', '2025-26', 'AAFZF5006F', '01/07/2014', '2', '2', 'Fir Holdings', '3 Bank Road', 'Pune', 'MAHARASHTRA', '411001', '9822000006', 'fir@example.com', 'Ward 6', '11', '1', '1', 'Pune', '30/09/2025', 'Uma Joshi', 'PARTNER');
INSERT INTO zalverix_1 (code, fig_pgbp, fig_hp, fig_other, fig_gti, fig_ti, fig_ded, fig_tax3, fig_cess, fig_totaltax, fig_bal_tax, fig_totaltax_intt, fig_taxpayable, fig_adv, fig_tds, fig_taxpaid, fig_refund, bank_acc_no, bank_micr, bank_acc_type) VALUES
 ('Z5F2025-26', '0', '0', '100000', '100000', '100000', '0', '30000', '1200', '31200', '31200', '31200', '31200', '0', '0', '0', '0', '801002223335', 'HDFC0000322', '1');
INSERT INTO ret_cgain (code) VALUES ('Z5F2025-26');
UPDATE ret_cgain SET fig_l1 = '0', fig_l1_1 = '0', fig_l1_2 = '0', fig_l1_3 = '0', fig_l1_4 = '0', fig_l1_5 = '0', fig_l1_c = '0', fig_l2 = '0', fig_l3 = '0', fig_l4 = '0', fig_s1 = '0', fig_s1_1 = '0', fig_s1_2 = '0', fig_s1_3 = '0', fig_s1_4 = '0', fig_s1_5 = '0', fig_s1_c = '0', fig_s2 = '0', fig_s3 = '0', fig_s4 = '0' WHERE code = 'Z5F2025-26';
INSERT INTO ret_curloss (code) VALUES ('Z5F2025-26');
UPDATE ret_curloss SET fig_1_1 = '0', fig_1_3 = '0', fig_1_4 = '0', fig_1_5 = '0', fig_2_1 = '0', fig_2_2 = '0', fig_2_4 = '0', fig_2_5 = '0', fig_3_1 = '0', fig_3_2 = '0', fig_3_4 = '0', fig_3_5 = '0', fig_4_1 = '0', fig_4_2 = '0', fig_4_4 = '0', fig_4_5 = '0', fig_5_1 = '0', fig_5_2 = '0', fig_5_3 = '0', fig_5_5 = '0', fig_8700 = '0', fig_8705 = '0', fig_8710 = '0', fig_loss_2 = '0', fig_loss_3 = '0', fig_loss_4 = '0', fig_sal_1 = '0', fig_sal_2 = '0', fig_sal_4 = '0', fig_sal_5 = '0', fig_totalloss_2 = '0', fig_totalloss_3 = '0', fig_totalloss_4 = '0', fig_2_3 = '0', fig_3_3 = '0', fig_4_3 = '0', fig_sp35_1 = '0', fig_sp35_2 = '0', fig_sp35_3 = '0', fig_sp35_4 = '0', fig_sp35_5 = '0', fig_sp_1 = '0', fig_sp_2 = '0', fig_sp_3 = '0', fig_sp_4 = '0', fig_sp_5 = '0' WHERE code = 'Z5F2025-26';
INSERT INTO ret_misc (code) VALUES ('Z5F2025-26');
INSERT INTO efile (code, type) VALUES ('Z5F2025-26', 'NCAP1'), ('Z5F2025-26', 'DateCGS1'), ('Z5F2025-26', 'DateCGS2'), ('Z5F2025-26', 'DateCGL1'), ('Z5F2025-26', 'DateCGL2'), ('Z5F2025-26', 'DateCGL3');
INSERT INTO efile (code, type, txt1, txt2, txt3) VALUES ('Z5F2025-26', 'STCG25_B_1', '100000', '150000', '5000');
INSERT INTO ret_dep1 (code, d_type, slno, name, "add", city, state, pin, descr, fig_1, fig_11) VALUES
 ('Z5F2025-26', 'PART', 1, 'Uma Joshi', '3 Bank Road', 'Pune', 'MAHARASHTRA', '411001', 'AAAPJ4444J', '100', '');
-- Z5E2024-25 (JSON, AY 2024-25): Z5C2021-22's firm and figures, with no current-year and no brought-forward loss.
CREATE TEMP TABLE z5e AS SELECT * FROM ret_1 WHERE code = 'Z5C2021-22';
UPDATE z5e SET code = 'Z5E2024-25', assyr = '2024-25', pan = 'AAFZE5005E', ass_name = 'Elm Partners', ver_date = '30/09/2024';
INSERT INTO ret_1 SELECT * FROM z5e;
DROP TABLE z5e;
CREATE TEMP TABLE z5e AS SELECT * FROM zalverix_1 WHERE code = 'Z5C2021-22';
UPDATE z5e SET code = 'Z5E2024-25';
INSERT INTO zalverix_1 SELECT * FROM z5e;
DROP TABLE z5e;
CREATE TEMP TABLE z5e AS SELECT * FROM ret_cgain WHERE code = 'Z5C2021-22';
UPDATE z5e SET code = 'Z5E2024-25';
INSERT INTO ret_cgain SELECT * FROM z5e;
DROP TABLE z5e;
CREATE TEMP TABLE z5e AS SELECT * FROM ret_dep1 WHERE code = 'Z5C2021-22' AND d_type = 'PART';
UPDATE z5e SET code = 'Z5E2024-25';
INSERT INTO ret_dep1 SELECT * FROM z5e;
DROP TABLE z5e;
INSERT INTO efile (code, type, num1, num8) VALUES ('Z5E2024-25', 'Cap2014_3', '0', '0');
INSERT INTO ret_misc (code) VALUES ('Z5E2024-25');
-- Z5C2021-22: a race horse loss of AY 2019-20 still carried forward (ScheduleCFL).
INSERT INTO ret_cfloss (code, fig_2_4, fig_9_4, fig_9_tot, fig_9_cf) VALUES ('Z5C2021-22', '30/09/2019', '15000', '15000', '15000');
UPDATE ret_cfloss SET fig_2_0 = ifnull(fig_2_0, '0'), fig_2_1 = ifnull(fig_2_1, '0'), fig_2_2 = ifnull(fig_2_2, '0'), fig_2_3 = ifnull(fig_2_3, '0'), fig_2_4 = ifnull(fig_2_4, '0'), fig_2_5 = ifnull(fig_2_5, '0'), fig_2_6 = ifnull(fig_2_6, '0'), fig_2_7 = ifnull(fig_2_7, '0'), fig_3_0 = ifnull(fig_3_0, '0'), fig_3_1 = ifnull(fig_3_1, '0'), fig_3_2 = ifnull(fig_3_2, '0'), fig_3_3 = ifnull(fig_3_3, '0'), fig_3_4 = ifnull(fig_3_4, '0'), fig_3_5 = ifnull(fig_3_5, '0'), fig_3_6 = ifnull(fig_3_6, '0'), fig_3_7 = ifnull(fig_3_7, '0'), fig_3_8 = ifnull(fig_3_8, '0'), fig_3_cf = ifnull(fig_3_cf, '0'), fig_3_set = ifnull(fig_3_set, '0'), fig_3_tot = ifnull(fig_3_tot, '0'), fig_9_0 = ifnull(fig_9_0, '0'), fig_9_1 = ifnull(fig_9_1, '0'), fig_9_2 = ifnull(fig_9_2, '0'), fig_9_3 = ifnull(fig_9_3, '0'), fig_9_4 = ifnull(fig_9_4, '0'), fig_9_5 = ifnull(fig_9_5, '0'), fig_9_6 = ifnull(fig_9_6, '0'), fig_9_7 = ifnull(fig_9_7, '0'), fig_9_8 = ifnull(fig_9_8, '0'), fig_b_0 = ifnull(fig_b_0, '0'), fig_b_1 = ifnull(fig_b_1, '0'), fig_b_2 = ifnull(fig_b_2, '0'), fig_b_3 = ifnull(fig_b_3, '0'), fig_b_4 = ifnull(fig_b_4, '0'), fig_b_5 = ifnull(fig_b_5, '0'), fig_b_6 = ifnull(fig_b_6, '0'), fig_b_7 = ifnull(fig_b_7, '0'), fig_b_8 = ifnull(fig_b_8, '0'), fig_b_cf = ifnull(fig_b_cf, '0'), fig_b_set = ifnull(fig_b_set, '0'), fig_b_tot = ifnull(fig_b_tot, '0'), fig_c_0 = ifnull(fig_c_0, '0'), fig_c_1 = ifnull(fig_c_1, '0'), fig_c_2 = ifnull(fig_c_2, '0'), fig_c_3 = ifnull(fig_c_3, '0'), fig_c_4 = ifnull(fig_c_4, '0'), fig_c_5 = ifnull(fig_c_5, '0'), fig_c_6 = ifnull(fig_c_6, '0'), fig_c_7 = ifnull(fig_c_7, '0'), fig_c_8 = ifnull(fig_c_8, '0'), fig_c_cf = ifnull(fig_c_cf, '0'), fig_c_set = ifnull(fig_c_set, '0'), fig_c_tot = ifnull(fig_c_tot, '0'), fig_t_0 = ifnull(fig_t_0, '0'), fig_t_1 = ifnull(fig_t_1, '0'), fig_t_2 = ifnull(fig_t_2, '0'), fig_t_3 = ifnull(fig_t_3, '0'), fig_t_4 = ifnull(fig_t_4, '0'), fig_t_5 = ifnull(fig_t_5, '0'), fig_t_6 = ifnull(fig_t_6, '0'), fig_t_7 = ifnull(fig_t_7, '0'), fig_t_8 = ifnull(fig_t_8, '0'), fig_t_cf = ifnull(fig_t_cf, '0'), fig_t_set = ifnull(fig_t_set, '0'), fig_t_tot = ifnull(fig_t_tot, '0'), fig_4_0 = ifnull(fig_4_0, '0'), fig_4_1 = ifnull(fig_4_1, '0'), fig_4_2 = ifnull(fig_4_2, '0'), fig_4_3 = ifnull(fig_4_3, '0'), fig_4_4 = ifnull(fig_4_4, '0'), fig_4_5 = ifnull(fig_4_5, '0'), fig_4_6 = ifnull(fig_4_6, '0'), fig_4_7 = ifnull(fig_4_7, '0'), fig_4_8 = ifnull(fig_4_8, '0'), fig_4_cf = ifnull(fig_4_cf, '0'), fig_4_set = ifnull(fig_4_set, '0'), fig_4_tot = ifnull(fig_4_tot, '0'), fig_5_0 = ifnull(fig_5_0, '0'), fig_7_0 = ifnull(fig_7_0, '0'), fig_7_1 = ifnull(fig_7_1, '0'), fig_7_2 = ifnull(fig_7_2, '0'), fig_7_3 = ifnull(fig_7_3, '0'), fig_7_4 = ifnull(fig_7_4, '0'), fig_7_5 = ifnull(fig_7_5, '0'), fig_7_6 = ifnull(fig_7_6, '0'), fig_7_7 = ifnull(fig_7_7, '0'), fig_7_8 = ifnull(fig_7_8, '0'), fig_7_cf = ifnull(fig_7_cf, '0'), fig_7_set = ifnull(fig_7_set, '0'), fig_7_tot = ifnull(fig_7_tot, '0'), fig_9_cf = ifnull(fig_9_cf, '0'), fig_9_set = ifnull(fig_9_set, '0'), fig_9_tot = ifnull(fig_9_tot, '0'), fig_sp35_8 = ifnull(fig_sp35_8, '0'), fig_sp35_cf = ifnull(fig_sp35_cf, '0') WHERE code = 'Z5C2021-22';
-- Z5C2021-22: its income from other sources, a commission whose nature names the agents in quotes (ScheduleOS).
INSERT INTO ret_other (code, fig_464, fig_470, fig_499, fig_new) VALUES ('Z5C2021-22', '200000', '200000', '200000', '200000');
INSERT INTO ret_dep1 (code, d_type, slno, name, city, fig_1) VALUES ('Z5C2021-22', 'OTHS1', 1, 'Commission from "Sea View" agents', '', '200000');
-- Z5A2019-20: income from other sources earned in Trinidad & Tobago, with tax paid there (ScheduleFSI, ScheduleTR1).
INSERT INTO ret_taxes (code, d_type, srno, name_bank, add_bank1, add_bank2, circle, amt_recd, rate_intt, last_amt) VALUES
 ('Z5A2019-20', 'REB90', 4, 'Trinidad & Tobago', '1868', 'TT45123', '40000', '40000', '4000', '4000');
-- Z5E2021-22: a short-term gain taxed at the applicable rate (30000) and a long-term gain at 20% (45000), with no
-- brought-forward loss set off against either (ScheduleCG).
UPDATE ret_cgain SET fig_607 = '100000', fig_616 = '30000', fig_2f = '30000', fig_3260 = '30000', fig_657 = '200000', fig_666 = '45000', fig_2e = '45000', fig_3390 = '45000' WHERE code = 'Z5E2021-22';
-- Z5HD2019-20: a long-term gain taxed at 10% under section 112 (ScheduleSI).
UPDATE ret_misc SET sec_1 = '112', rate_1 = '10', amtin_1 = '50000', amttax_1 = '5000' WHERE code = 'Z5HD2019-20';
-- Z5G2016-17 (XML, AY 2016-17): Z5B2016-17's firm with no capital gain at all (no ret_cgain row).
CREATE TEMP TABLE z5g AS SELECT * FROM ret_1 WHERE code = 'Z5B2016-17';
UPDATE z5g SET code = 'Z5G2016-17', pan = 'AAFZG5007G', ass_name = 'Gulmohar Traders';
INSERT INTO ret_1 SELECT * FROM z5g; DROP TABLE z5g;
CREATE TEMP TABLE z5g AS SELECT * FROM zalverix_1 WHERE code = 'Z5B2016-17';
UPDATE z5g SET code = 'Z5G2016-17'; INSERT INTO zalverix_1 SELECT * FROM z5g; DROP TABLE z5g;
INSERT INTO ret_taxauditnew (code, d_type, slno, pslno, xmlhead, fig, headbreak, figure)
 SELECT 'Z5G2016-17', d_type, slno, pslno, xmlhead, fig, headbreak, figure FROM ret_taxauditnew WHERE code = 'Z5B2016-17';
INSERT INTO efile (code, type, pass) VALUES ('Z5G2016-17', 'USER', 'z5g-pass');
INSERT INTO ret_misc (code) VALUES ('Z5G2016-17');
