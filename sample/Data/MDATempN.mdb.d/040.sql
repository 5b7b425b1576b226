-- 040_ZALVERIX6JSON: ITR-6 JSON client Z6J2024-25 (AAACZ6001F), AY 2024-25.
CREATE TABLE IF NOT EXISTS ret_md_be (code TEXT);
CREATE TABLE IF NOT EXISTS ret_misc (code TEXT);
CREATE TABLE IF NOT EXISTS zalverix_1 (code TEXT);
CREATE TABLE IF NOT EXISTS ret_cgain (code TEXT);
CREATE TABLE IF NOT EXISTS ret_cfloss (code TEXT);
CREATE TABLE IF NOT EXISTS ret_pgbp (code TEXT);
CREATE TABLE IF NOT EXISTS ret_fassets (code TEXT);
ALTER TABLE efile ADD COLUMN "date1" TEXT;
ALTER TABLE efile ADD COLUMN "new3" TEXT;
ALTER TABLE efile ADD COLUMN "new4" TEXT;
ALTER TABLE efile ADD COLUMN "num1" TEXT;
ALTER TABLE efile ADD COLUMN "num10" TEXT;
ALTER TABLE efile ADD COLUMN "num11" TEXT;
ALTER TABLE efile ADD COLUMN "num2" TEXT;
ALTER TABLE efile ADD COLUMN "num20" TEXT;
ALTER TABLE efile ADD COLUMN "num3" TEXT;
ALTER TABLE efile ADD COLUMN "num4" TEXT;
ALTER TABLE efile ADD COLUMN "num5" TEXT;
ALTER TABLE efile ADD COLUMN "num6" TEXT;
ALTER TABLE efile ADD COLUMN "num7" TEXT;
ALTER TABLE efile ADD COLUMN "num8" TEXT;
ALTER TABLE efile ADD COLUMN "num9" TEXT;
ALTER TABLE efile ADD COLUMN "tottxt2" TEXT;
ALTER TABLE efile ADD COLUMN "ttt" TEXT;
ALTER TABLE efile ADD COLUMN "txt1" TEXT;
ALTER TABLE efile ADD COLUMN "txt10" TEXT;
ALTER TABLE efile ADD COLUMN "txt11" TEXT;
ALTER TABLE efile ADD COLUMN "txt14" TEXT;
ALTER TABLE efile ADD COLUMN "txt15" TEXT;
ALTER TABLE efile ADD COLUMN "txt16" TEXT;
ALTER TABLE efile ADD COLUMN "txt17" TEXT;
ALTER TABLE efile ADD COLUMN "txt18" TEXT;
ALTER TABLE efile ADD COLUMN "txt19" TEXT;
ALTER TABLE efile ADD COLUMN "txt2" TEXT;
ALTER TABLE efile ADD COLUMN "txt20" TEXT;
ALTER TABLE efile ADD COLUMN "txt3" TEXT;
ALTER TABLE efile ADD COLUMN "txt4" TEXT;
ALTER TABLE efile ADD COLUMN "txt5" TEXT;
ALTER TABLE efile ADD COLUMN "txt6" TEXT;
ALTER TABLE efile ADD COLUMN "txt7" TEXT;
ALTER TABLE efile ADD COLUMN "txt8" TEXT;
ALTER TABLE efile ADD COLUMN "txt9" TEXT;
ALTER TABLE efile ADD COLUMN "txtmem" TEXT;
ALTER TABLE efile ADD COLUMN "type" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_2biv" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_2d" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_2e" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_2f" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_3255" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_3260" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_3385" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_3390" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_3400" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_3d" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_3e" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_607" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_609" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_610" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_611" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_616" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_643" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_657" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_659" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_660" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_661" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_666" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_947" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_biv" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l1" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l1_1" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l1_2" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l1_3" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l1_4" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l1_5" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l1_c" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l2" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l3" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_l4" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s1" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s1_1" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s1_2" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s1_3" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s1_4" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s1_5" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s1_c" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s2" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s3" TEXT;
ALTER TABLE ret_cgain ADD COLUMN "fig_s4" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amtin_1" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amtin_2" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amtin_3" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amtin_4" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amttax_1" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amttax_2" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amttax_3" TEXT;
ALTER TABLE ret_misc ADD COLUMN "amttax_4" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_5501" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_5502" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_5504" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_5505" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_5520" TEXT;
ALTER TABLE ret_misc ADD COLUMN "num_10b_8" TEXT;
ALTER TABLE ret_misc ADD COLUMN "num_10ba_8" TEXT;
ALTER TABLE ret_misc ADD COLUMN "rate_1" TEXT;
ALTER TABLE ret_misc ADD COLUMN "rate_2" TEXT;
ALTER TABLE ret_misc ADD COLUMN "rate_3" TEXT;
ALTER TABLE ret_misc ADD COLUMN "rate_4" TEXT;
ALTER TABLE ret_misc ADD COLUMN "sec_1" TEXT;
ALTER TABLE ret_misc ADD COLUMN "sec_2" TEXT;
ALTER TABLE ret_misc ADD COLUMN "sec_3" TEXT;
ALTER TABLE ret_misc ADD COLUMN "sec_4" TEXT;
ALTER TABLE ret_1 ADD COLUMN "a_firm" TEXT;
ALTER TABLE ret_1 ADD COLUMN "a_memno" TEXT;
ALTER TABLE ret_1 ADD COLUMN "a_name" TEXT;
ALTER TABLE ret_1 ADD COLUMN "a_pan" TEXT;
ALTER TABLE ret_1 ADD COLUMN "hold_comp_add1" TEXT;
ALTER TABLE ret_1 ADD COLUMN "hold_comp_add2" TEXT;
ALTER TABLE ret_1 ADD COLUMN "hold_comp_add3" TEXT;
ALTER TABLE ret_1 ADD COLUMN "hold_comp_name" TEXT;
ALTER TABLE ret_1 ADD COLUMN "hold_comp_pan" TEXT;
ALTER TABLE ret_1 ADD COLUMN "n_company" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nat_oth" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nb_1" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nb_2" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nb_3" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nb_4" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nb_5" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nb_6" TEXT;
ALTER TABLE ret_1 ADD COLUMN "nb_7" TEXT;
ALTER TABLE ret_1 ADD COLUMN "q_44aa" TEXT;
ALTER TABLE ret_1 ADD COLUMN "q_44ab_a" TEXT;
ALTER TABLE ret_1 ADD COLUMN "q_44ab_a_date" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "d_type" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "name" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "pan" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "add1" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "city" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "state" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "pin" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "desig" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "ownership" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "foreign_country" TEXT;
ALTER TABLE ret_md_be ADD COLUMN "foreign_zip" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN "pslno" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN "j_field" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN "j_brac" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN "j_comma" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN "j_val_text" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN "descr2" TEXT;
ALTER TABLE ret_taxauditnew ADD COLUMN "descr4" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "fig_7" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "fig_8" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "fig_9" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "fig_10" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "fig_11" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "fig_12" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "fig_13" TEXT;
ALTER TABLE ret_dep1 ADD COLUMN "add" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_264" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_248" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_243" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_242" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_239" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_240" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_237" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_236" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_80CCF" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_235" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_262" TEXT;
ALTER TABLE ret_misc ADD COLUMN "num_933" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_8810" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_292" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_295" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_252" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_256" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_282" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_275" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_257" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_283" TEXT;
ALTER TABLE ret_misc ADD COLUMN "fig_8815" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_3i" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_3ii" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_agri" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_bal_loss" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_bf_loss_set" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_cf_loss" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_ded" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_fbt_payable" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_fbt_refund" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_fbt_tax_paid" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_gti" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_hp" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_l_cap1" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_loss_set" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_other" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_other_other" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_other_race" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_pgbp" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_s_cap1" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_s_cap2" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_s_cap3" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_ti" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_tot_heads" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_total" TEXT;
ALTER TABLE zalverix_1 ADD COLUMN "fig_total_cap" TEXT;
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, email, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, q_44aa, q_44ab_a, q_44ab_a_date, a_name, a_memno, a_firm, a_pan, nat_oth, n_company, nb_1) VALUES
 ('Z6J2024-25', '2024-25', 'AAACZ6001F', 'ZETA SIX INDUSTRIES LTD', '12 MILL ROAD', 'PUNE', 'MAHARASHTRA', '411001', 'accounts@zeta6.example', '15/06/2005', '1', '11', '1', 'RAVI KUMAR', 'PUNE', '30/10/2024', '1', '1', '28/09/2024', 'S MEHTA', '123456', 'MEHTA AND CO', 'AAAFM1234C', '101234W', '4', '0');
INSERT INTO ret_md_be (code, d_type, name, pan, add1, city, state, pin, desig, ownership) VALUES
 ('Z6J2024-25', 'MD', 'RAVI KUMAR', 'ABCPK1234E', '4 HILL VIEW', 'PUNE', 'MAHARASHTRA', '411004', 'Managing Director', '01234567'),
 ('Z6J2024-25', 'BE', 'ANITA KUMAR', 'ABCPK5678F', '4 HILL VIEW', 'PUNE', 'MAHARASHTRA', '411004', '', '60');
INSERT INTO ret_taxauditnew (code, d_type, slno, pslno, j_field, j_brac, j_val_text, figure, j_comma) VALUES
 ('Z6J2024-25', 'NEWINDBAL', 1, 1, 'Equity', '{', '', '', ''),
 ('Z6J2024-25', 'NEWINDBAL', 2, 2, 'EquityShareCapital', '', 'V', '5000000', ','),
 ('Z6J2024-25', 'NEWINDBAL', 3, 3, 'TotalEquity', '', 'V', '8000000', '},'),
 ('Z6J2024-25', 'NEWINDBAL', 4, 4, 'TotEquityAndLiabilities', '', 'V', '8000000', '},'),
 ('Z6J2024-25', 'NEWINDBAL', 5, 5, 'Assets', '{', '', '', ''),
 ('Z6J2024-25', 'NEWINDBAL', 6, 6, 'TotalAssets', '', 'V', '8000000', '}},'),
 ('Z6J2024-25', 'NEWINDPL', 1, 1, 'GrossProfitTrnsfFrmTrdAcc', '', 'V', '2500000', ','),
 ('Z6J2024-25', 'NEWINDPL', 2, 2, 'TotCreditsToPL', '', 'V', '2600000', '},'),
 ('Z6J2024-25', 'NEWINDPL', 3, 3, 'Freight', '', 'V', '40000', ','),
 ('Z6J2024-25', 'NEWINDPL', 4, 4, 'TotExpenses', '', 'V', '900000', '}},'),
 ('Z6J2024-25', 'NEWINDPL', 5, 5, 'ProvForCurrTax', '', 'V', '400000', ','),
 ('Z6J2024-25', 'NEWINDPL', 6, 6, 'ProfitAfterTax', '', 'V', '1300000', '}},');
INSERT INTO ret_dep1 (code, d_type, slno, name, descr, fig_1, fig_2, fig_3, fig_4, fig_5, fig_6, fig_7, fig_8, fig_9, grp) VALUES
 ('Z6J2024-25', 'SCH_SH1A', 1, 'ANITA KUMAR', 'ABCPK5678F', '', 'Resident', 'Equity Shares', '', '01/04/2010', '300000', '10', '10', '3000000', ''),
 ('Z6J2024-25', 'SCHALA', 1, '', '', '411001', '01/04/2015', '2500000', 'Office', '', '', '', '', '', 'PLOT 7 MIDC PUNE');
INSERT INTO zalverix_1 (code, fig_pgbp, fig_gti, fig_ti, fig_ded, fig_tot_heads, fig_bal_loss) VALUES ('Z6J2024-25', '1700000', '1700000', '1650000', '50000', '1700000', '1700000');
INSERT INTO ret_misc (code, fig_242) VALUES ('Z6J2024-25', '50000');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6J2024-25','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
INSERT INTO efile (code, type) VALUES ('Z6J2024-25', 'Cap2014_3');
-- Z6T2023-24 (AAACZ6002G), AY 2023-24: no Ind-AS rows (the templates INDASBS2022.txt/INDASPL2023.txt are written), no ret_misc row.
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a) VALUES
 ('Z6T2023-24', '2023-24', 'AAACZ6002G', 'ZETA TWO TRADERS PVT LTD', '3 DOCK STREET', 'KOCHI', 'KERALA', '682001', '01/08/2012', '2', '11', '1', 'MEERA NAIR', 'KOCHI', '15/10/2023', '4', '0', '0');
INSERT INTO efile (code, type) VALUES ('Z6T2023-24', 'Cap2014_3');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6T2023-24','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
-- Z6K2024-25 (AAACZ6003H), AY 2024-25: no bond sale (no Cap2014_3 row); a land sale whose buyer has no PAN and a
-- two-line address, an improvement with cost and index left blank; BCap2014_1/BCap2014_4 set-off rows with columns left empty.
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a) VALUES
 ('Z6K2024-25', '2024-25', 'AAACZ6003H', 'ZETA THREE ESTATES PVT LTD', '9 LAKE ROAD', 'NAGPUR', 'MAHARASHTRA', '440001', '01/04/2009', '2', '11', '1', 'ARUN DESAI', 'NAGPUR', '30/10/2024', '4', '0', '0');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6K2024-25','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
INSERT INTO efile (code, type, txt1, num20, num1, txt5, txt4, num4, num11, num7, num8, num10) VALUES ('Z6K2024-25', 'Cap2014_2_Multi', 'L', '1', '900000', '10/05/2023', '01/04/2010', '300000', '500000', '500000', '400000', '400000');
INSERT INTO efile (code, type, num20, txt1, txt3, num1, txtmem, txt4) VALUES ('Z6K2024-25', 'CAP_H_B_Multi', '1', 'NIRMALA JOSHI', '100', '900000', 'PLOT 12, CIVIL LINES' || char(13) || char(10) || 'NAGPUR', '440001');
INSERT INTO efile (code, type, num20, txt1, txt2, txt3, txt4) VALUES ('Z6K2024-25', 'C_IMP_Multi', '1', '1', '', '01/04/2015', '');
INSERT INTO efile (code, type, num1) VALUES ('Z6K2024-25', 'BCap2014_1', '0');
INSERT INTO efile (code, type, num1, num2, num3) VALUES ('Z6K2024-25', 'BCap2014_4', '0', '0', '0');
-- Z6K2024-25 also has a section 112 entry at 10% (ret_misc), and other income of a nature with quotes and of one
-- with no nature (OTHS1 name left empty); and a 112A entry (second slot) whose tax of 500 is below the 1000 of
-- its pass-through 112A gain of 10000 (APTIINC num4).
INSERT INTO ret_misc (code, sec_1, rate_1, amtin_1, amttax_1, sec_2, rate_2, amtin_2, amttax_2) VALUES ('Z6K2024-25', '112', '10', '100000', '10000', '112A', '10', '50000', '500');
INSERT INTO efile (code, type, num4) VALUES ('Z6K2024-25', 'APTIINC', '10000');
INSERT INTO ret_other (code) VALUES ('Z6K2024-25');
INSERT INTO ret_dep1 (code, d_type, slno, name, city, fig_1) VALUES ('Z6K2024-25', 'OTHS1', 1, 'Hire of "Ganesh" hall', '', '40000'),
 ('Z6K2024-25', 'OTHS1', 2, NULL, '', '10000');
-- Z6N2025-26 (AAACZ6004J), AY 2025-26: no bond sale (no Cap2014_3 row); equity sold before 23 July 2024 with a section 94(7)
-- loss of 10000; a land sale with no period (TXT6), a buyer with no PAN and a two-line address, an improvement with cost
-- and index left blank; BCap2014_1/_20/_4/_5 set-off rows with columns left empty.
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a) VALUES
 ('Z6N2025-26', '2025-26', 'AAACZ6004J', 'ZETA FOUR HOLDINGS PVT LTD', '5 RIVER ROAD', 'SURAT', 'GUJARAT', '395001', '01/04/2011', '2', '11', '1', 'HEMA SHAH', 'SURAT', '30/10/2025', '4', '0', '0');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6N2025-26','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
INSERT INTO efile (code, type) VALUES ('Z6N2025-26', 'NCAP1');
INSERT INTO efile (code, type, txt1, txt2, txt3) VALUES ('Z6N2025-26', 'STCG25_B_1', '300000', '500000', '10000');
INSERT INTO efile (code, type, txt1, num20, num1, txt5, txt4, num4, num11, num7, num8, num10) VALUES ('Z6N2025-26', 'Cap2014_2_Multi', 'L', '1', '900000', '10/05/2024', '01/04/2010', '300000', '500000', '500000', '400000', '400000');
INSERT INTO efile (code, type, num20, txt1, txt3, num1, txtmem, txt4) VALUES ('Z6N2025-26', 'CAP_H_B_Multi', '1', 'KIRAN PATEL', '100', '900000', 'PLOT 3, ATHWA LINES' || char(13) || char(10) || 'SURAT', '395007');
INSERT INTO efile (code, type, num20, txt1, txt2, txt3, txt4) VALUES ('Z6N2025-26', 'C_IMP_Multi', '1', '1', '', '01/04/2015', '');
INSERT INTO efile (code, type, num7) VALUES ('Z6N2025-26', 'BCap2014_1', '0');
INSERT INTO efile (code, type, num7) VALUES ('Z6N2025-26', 'BCap2014_20', '0');
INSERT INTO efile (code, type, num1, num2, num3, num7, num8, num9) VALUES ('Z6N2025-26', 'BCap2014_4', '0', '0', '0', '0', '0', '0');
INSERT INTO efile (code, type, num1, num2, num3, num7, num8, num9) VALUES ('Z6N2025-26', 'BCap2014_5', '0', '0', '0', '0', '0', '0');
INSERT INTO efile (code, type) VALUES ('Z6N2025-26', 'DateCGS1');
INSERT INTO efile (code, type) VALUES ('Z6N2025-26', 'DateCGS2');
INSERT INTO efile (code, type) VALUES ('Z6N2025-26', 'DateCGL1');
INSERT INTO efile (code, type) VALUES ('Z6N2025-26', 'DateCGL2');
INSERT INTO efile (code, type) VALUES ('Z6N2025-26', 'DateCGL3');
-- Z6N2025-26 also has a section 112 entry at 10% (ret_misc) and a SIBBJ entry with its rate left empty.
INSERT INTO ret_misc (code, sec_1, rate_1, amtin_1, amttax_1) VALUES ('Z6N2025-26', '112', '10', '100000', '10000');
INSERT INTO efile (code, type, txt2, txt3, txt4, txt5) VALUES ('Z6N2025-26', 'SIBBJ', '5BBJ', '', '20000', '6000');
-- Z6P2024-25 (AAACZ6005K), AY 2024-25: the 44AB flag left empty; nature of company 1 with no SUB rows; a key person
-- with neither pin nor foreign zip; an owner abroad (BE1) with a foreign zip of letters and digits.
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a) VALUES
 ('Z6P2024-25', '2024-25', 'AAACZ6005K', 'ZETA FIVE FOODS PVT LTD', '5 FORT ROAD', 'MYSURU', 'KARNATAKA', '570001', '01/04/2011', '2', '11', '1', 'SUNIL RAO', 'MYSURU', '30/10/2024', '1', '0', NULL);
INSERT INTO ret_md_be (code, d_type, name, pan, add1, city, state, pin, desig, ownership, foreign_country, foreign_zip) VALUES
 ('Z6P2024-25', 'MD', 'SUNIL RAO', 'ABCPR2222G', '8 PALACE ROAD', 'MYSURU', 'KARNATAKA', '', 'Director', '', '', ''),
 ('Z6P2024-25', 'BE1', 'ORBIT HOLDINGS LTD', '', '1 KING STREET', 'LONDON', 'FOREIGN', '', '', '75', '44', 'SW1A 1AA');
INSERT INTO efile (code, type) VALUES ('Z6P2024-25', 'Cap2014_3');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6P2024-25','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
-- Z6Q2024-25 (AAACZ6006L), AY 2024-25: audited under 44AB by an auditor whose firm registration number is left empty.
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a, q_44ab_a_date, a_name, a_memno, a_firm, a_pan, nat_oth) VALUES
 ('Z6Q2024-25', '2024-25', 'AAACZ6006L', 'ZETA SIX METALS PVT LTD', '2 STATION ROAD', 'SALEM', 'TAMIL NADU', '636001', '01/04/2013', '2', '11', '1', 'LATHA IYER', 'SALEM', '30/10/2024', '4', '1', '1', '20/09/2024', 'R IYER', '204567', 'IYER AND CO', 'AAAFI4567D', NULL);
INSERT INTO efile (code, type) VALUES ('Z6Q2024-25', 'Cap2014_3');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6Q2024-25','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
-- Z6R2024-25 (AAACZ6007M), AY 2024-25: a P&L whose payee without PAN (BD1JSON) has a name with quotes; a shareholder
-- who ceased during the year (SCH_SH1C, PAN in descr); bullion (SCHALH) with its quantity left empty.
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a) VALUES
 ('Z6R2024-25', '2024-25', 'AAACZ6007M', 'ZETA SEVEN TEXTILES PVT LTD', '7 MILL LANE', 'SURAT', 'GUJARAT', '395003', '01/04/2014', '2', '11', '1', 'NEHA SHAH', 'SURAT', '30/10/2024', '4', '0', '0');
INSERT INTO ret_taxauditnew (code, d_type, slno, pslno, j_field, j_brac, j_val_text, figure, j_comma) VALUES
 ('Z6R2024-25', 'PL_6', 1, 1, 'GrossProfitTrnsfFrmTrdAcc', '', 'V', '100000', ','),
 ('Z6R2024-25', 'PL_6', 2, 2, 'TotCreditsToPL', '', 'V', '100000', '},'),
 ('Z6R2024-25', 'PL_6', 3, 3, 'Freight', '', 'V', '0', ','),
 ('Z6R2024-25', 'PL_6', 4, 4, 'OthersPANNotAvlblDtlTotal', '', 'V', '5000', '}}');
INSERT INTO efile (code, type, txt1, txt2, txt3, txt4, txt5, txt6, txt7, txt8, txt9, txt10, txt11) VALUES
 ('Z6R2024-25', 'BD1JSON', 'SHREE "GANESH" TRADERS', '', '', '', '', 'SURAT', '11', '91', '395003', '', '5000');
INSERT INTO ret_dep1 (code, d_type, slno, name, descr, city, fig_1, fig_2, fig_3, fig_4, fig_5, fig_6, fig_7, fig_8, fig_9, fig_10, fig_11, fig_13) VALUES
 ('Z6R2024-25', 'SCH_SH1C', 1, 'VIJAY SHAH', 'ABCPS1111K', '', '', 'Resident', 'Equity Shares', '', '01/04/2012', '1000', '10', '10', '10000', '31/12/2023', 'Transfer/Sale', ''),
 ('Z6R2024-25', 'SCHALH', 1, 'Bullion', '', '', NULL, '500000', '01/04/2018', 'Investment', '', '', '', '', '', '', '', '');
INSERT INTO efile (code, type) VALUES ('Z6R2024-25', 'Cap2014_3');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6R2024-25','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
-- Z6D2022-23 (AAACZ6008N), AY 2022-23: exempt income only under a DTAA (one DTAA_IE row of 5000); its ret_misc row has
-- Fig_5502 and Fig_5504 left empty.
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a) VALUES
 ('Z6D2022-23', '2022-23', 'AAACZ6008N', 'ZETA EIGHT EXPORTS PVT LTD', '4 BEACH ROAD', 'CHENNAI', 'TAMIL NADU', '600001', '01/04/2010', '2', '11', '1', 'KAVYA RAO', 'CHENNAI', '30/10/2022', '4', '0', '0');
INSERT INTO efile (code, type) VALUES ('Z6D2022-23', 'Cap2014_3');
INSERT INTO ret_cgain (code,fig_2biv,fig_2d,fig_2e,fig_2f,fig_3255,fig_3260,fig_3385,fig_3390,fig_3400,fig_3d,fig_3e,fig_607,fig_609,fig_610,fig_611,fig_616,fig_643,fig_657,fig_659,fig_660,fig_661,fig_666,fig_947,fig_biv,fig_l1,fig_l1_1,fig_l1_2,fig_l1_3,fig_l1_4,fig_l1_5,fig_l1_c,fig_l2,fig_l3,fig_l4,fig_s1,fig_s1_1,fig_s1_2,fig_s1_3,fig_s1_4,fig_s1_5,fig_s1_c,fig_s2,fig_s3,fig_s4) VALUES ('Z6D2022-23','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0','0');
INSERT INTO ret_misc (code, fig_5520) VALUES ('Z6D2022-23', '5000');
INSERT INTO efile (code, type, num1, txt2, txt3, txt4, txt5, txt6) VALUES ('Z6D2022-23', 'DTAA_IE', '5000', 'SINGAPORE', '7', 'BP', 'Y', '65');
-- Z6G2024-25 and Z6G2025-26 (AAACZ6009P), AY 2024-25 and 2025-26: a company with no capital gain at all (no ret_cgain
-- row and no capital-gain efile rows).
INSERT INTO ret_1 (code, assyr, pan, ass_name, add1, add5, add6, pincode, dob, status, r_sec, q_resident, ver_name, ver_place, ver_date, n_company, q_44aa, q_44ab_a) VALUES
 ('Z6G2024-25', '2024-25', 'AAACZ6009P', 'ZETA NINE SERVICES PVT LTD', '6 CANAL ROAD', 'INDORE', 'MADHYA PRADESH', '452001', '01/04/2016', '2', '11', '1', 'RAHUL JAIN', 'INDORE', '30/10/2024', '4', '0', '0'),
 ('Z6G2025-26', '2025-26', 'AAACZ6009P', 'ZETA NINE SERVICES PVT LTD', '6 CANAL ROAD', 'INDORE', 'MADHYA PRADESH', '452001', '01/04/2016', '2', '11', '1', 'RAHUL JAIN', 'INDORE', '30/10/2025', '4', '0', '0');
