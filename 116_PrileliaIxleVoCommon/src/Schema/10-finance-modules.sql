-- The tables and columns of the IxleVo finance modules (NL journals, PL and SL invoices, cash book,
-- exchange rates, cost of sale codes, aged debtors and creditors, budgets) that 02-tables.sql does
-- not hold, with the demo rows their jobs need. Wide tables keep one column per line slot of a page.

-- NL journals not yet posted: a row per page of ten lines; slash and page_no are blank on the first page.
CREATE TABLE nljrnm (
  action_indicator VARCHAR(24), analysis1 VARCHAR(24), analysis2 VARCHAR(24),
  analysis3 VARCHAR(24), curr_code01 VARCHAR(24), curr_code02 VARCHAR(24), curr_code03 VARCHAR(24),
  curr_code04 VARCHAR(24), curr_code05 VARCHAR(24), curr_code06 VARCHAR(24),
  curr_code07 VARCHAR(24), curr_code08 VARCHAR(24), curr_code09 VARCHAR(24),
  curr_code10 VARCHAR(24), curr_freq01 VARCHAR(24), curr_freq02 VARCHAR(24),
  curr_freq03 VARCHAR(24), curr_freq04 VARCHAR(24), curr_freq05 VARCHAR(24),
  curr_freq06 VARCHAR(24), curr_freq07 VARCHAR(24), curr_freq08 VARCHAR(24),
  curr_freq09 VARCHAR(24), curr_freq10 VARCHAR(24), curr_type01 VARCHAR(24),
  curr_type02 VARCHAR(24), curr_type03 VARCHAR(24), curr_type04 VARCHAR(24),
  curr_type05 VARCHAR(24), curr_type06 VARCHAR(24), curr_type07 VARCHAR(24),
  curr_type08 VARCHAR(24), curr_type09 VARCHAR(24), curr_type10 VARCHAR(24), dated DATETIME,
  exchange_rate01 DOUBLE, exchange_rate02 DOUBLE, exchange_rate03 DOUBLE, exchange_rate04 DOUBLE,
  exchange_rate05 DOUBLE, exchange_rate06 DOUBLE, exchange_rate07 DOUBLE, exchange_rate08 DOUBLE,
  exchange_rate09 DOUBLE, exchange_rate10 DOUBLE, expiry_date DATETIME, fix_rate_ind01 VARCHAR(24),
  fix_rate_ind02 VARCHAR(24), fix_rate_ind03 VARCHAR(24), fix_rate_ind04 VARCHAR(24),
  fix_rate_ind05 VARCHAR(24), fix_rate_ind06 VARCHAR(24), fix_rate_ind07 VARCHAR(24),
  fix_rate_ind08 VARCHAR(24), fix_rate_ind09 VARCHAR(24), fix_rate_ind10 VARCHAR(24),
  group_journal VARCHAR(24), hold_indicator VARCHAR(24), interco_flag VARCHAR(24),
  journal_no VARCHAR(24), journal_type INT, line_amounts01 DOUBLE, line_amounts02 DOUBLE,
  line_amounts03 DOUBLE, line_amounts04 DOUBLE, line_amounts05 DOUBLE, line_amounts06 DOUBLE,
  line_amounts07 DOUBLE, line_amounts08 DOUBLE, line_amounts09 DOUBLE, line_amounts10 DOUBLE,
  line_narrative01 VARCHAR(24), line_narrative02 VARCHAR(24), line_narrative03 VARCHAR(24),
  line_narrative04 VARCHAR(24), line_narrative05 VARCHAR(24), line_narrative06 VARCHAR(24),
  line_narrative07 VARCHAR(24), line_narrative08 VARCHAR(24), line_narrative09 VARCHAR(24),
  line_narrative10 VARCHAR(24), line_vat_amts01 DOUBLE, line_vat_amts02 DOUBLE,
  line_vat_amts03 DOUBLE, line_vat_amts04 DOUBLE, line_vat_amts05 DOUBLE, line_vat_amts06 DOUBLE,
  line_vat_amts07 DOUBLE, line_vat_amts08 DOUBLE, line_vat_amts09 DOUBLE, line_vat_amts10 DOUBLE,
  line_vatcodes01 VARCHAR(24), line_vatcodes02 VARCHAR(24), line_vatcodes03 VARCHAR(24),
  line_vatcodes04 VARCHAR(24), line_vatcodes05 VARCHAR(24), line_vatcodes06 VARCHAR(24),
  line_vatcodes07 VARCHAR(24), line_vatcodes08 VARCHAR(24), line_vatcodes09 VARCHAR(24),
  line_vatcodes10 VARCHAR(24), multidiv01 VARCHAR(24), multidiv02 VARCHAR(24),
  multidiv03 VARCHAR(24), multidiv04 VARCHAR(24), multidiv05 VARCHAR(24), multidiv06 VARCHAR(24),
  multidiv07 VARCHAR(24), multidiv08 VARCHAR(24), multidiv09 VARCHAR(24), multidiv10 VARCHAR(24),
  narrative VARCHAR(24), nlyear VARCHAR(24), no_of_lines VARCHAR(24), nominal_codes01 VARCHAR(24),
  nominal_codes02 VARCHAR(24), nominal_codes03 VARCHAR(24), nominal_codes04 VARCHAR(24),
  nominal_codes05 VARCHAR(24), nominal_codes06 VARCHAR(24), nominal_codes07 VARCHAR(24),
  nominal_codes08 VARCHAR(24), nominal_codes09 VARCHAR(24), nominal_codes10 VARCHAR(24),
  page_no VARCHAR(24), period_entered VARCHAR(24), period_indicator VARCHAR(24),
  report_amount01 DOUBLE, report_amount02 DOUBLE, report_amount03 DOUBLE, report_amount04 DOUBLE,
  report_amount05 DOUBLE, report_amount06 DOUBLE, report_amount07 DOUBLE, report_amount08 DOUBLE,
  report_amount09 DOUBLE, report_amount10 DOUBLE, rept_curr_cd01 VARCHAR(24),
  rept_curr_cd02 VARCHAR(24), rept_curr_cd03 VARCHAR(24), rept_curr_cd04 VARCHAR(24),
  rept_curr_cd05 VARCHAR(24), rept_curr_cd06 VARCHAR(24), rept_curr_cd07 VARCHAR(24),
  rept_curr_cd08 VARCHAR(24), rept_curr_cd09 VARCHAR(24), rept_curr_cd10 VARCHAR(24),
  revalue_status01 VARCHAR(24), revalue_status02 VARCHAR(24), revalue_status03 VARCHAR(24),
  revalue_status04 VARCHAR(24), revalue_status05 VARCHAR(24), revalue_status06 VARCHAR(24),
  revalue_status07 VARCHAR(24), revalue_status08 VARCHAR(24), revalue_status09 VARCHAR(24),
  revalue_status10 VARCHAR(24), slash VARCHAR(24), source1 VARCHAR(24), source2 VARCHAR(24),
  total_credits DOUBLE, total_debits DOUBLE, total_no_of_lines VARCHAR(24), trans_amount01 DOUBLE,
  trans_amount02 DOUBLE, trans_amount03 DOUBLE, trans_amount04 DOUBLE, trans_amount05 DOUBLE,
  trans_amount06 DOUBLE, trans_amount07 DOUBLE, trans_amount08 DOUBLE, trans_amount09 DOUBLE,
  trans_amount10 DOUBLE, transaction_group VARCHAR(24), transdate DATETIME, last_line_key SMALLINT,
  line_key01 SMALLINT, line_key02 SMALLINT, line_key03 SMALLINT, line_key04 SMALLINT,
  line_key05 SMALLINT, line_key06 SMALLINT, line_key07 SMALLINT, line_key08 SMALLINT,
  line_key09 SMALLINT, line_key10 SMALLINT
) CHARSET=latin1;

-- The journal register, the journal extensions and their extended text.
CREATE TABLE nljregm (journal_no VARCHAR(10) NOT NULL PRIMARY KEY, status CHAR(1), description VARCHAR(30));
CREATE TABLE nlanalm (journal VARCHAR(10), line VARCHAR(4), page_no VARCHAR(10), analysis1 VARCHAR(10), analysis2 VARCHAR(10), analysis3 VARCHAR(10));
CREATE TABLE nljrngm (journal_no VARCHAR(10), slash VARCHAR(1), page_no VARCHAR(4), vat_register VARCHAR(10));
CREATE TABLE nljrnem (journal_no VARCHAR(10), slash VARCHAR(1), page_no VARCHAR(4), journal_key VARCHAR(10));
CREATE TABLE nljrngvm (journal_no VARCHAR(10), slash VARCHAR(1), page_no VARCHAR(4));
CREATE TABLE nljrnlkm (journal_no VARCHAR(10), slash VARCHAR(1), page_no VARCHAR(4));
CREATE TABLE prjxm (jrn_num VARCHAR(10), page_num VARCHAR(4));
CREATE TABLE cegtextm (key_field1 VARCHAR(46), key_field2 VARCHAR(26), key_field3 VARCHAR(19), journal_text1 VARCHAR(60),
  journal_text2 VARCHAR(60), journal_text3 VARCHAR(60), journal_text4 VARCHAR(60), journal_text5 VARCHAR(60));

-- NL transactions, as journals are posted.
CREATE TABLE nltranm (
  analysis_code1 VARCHAR(24), analysis_code2 VARCHAR(24), analysis_code3 VARCHAR(24),
  batch_reference VARCHAR(24), currency_amount DOUBLE, currency_code VARCHAR(24),
  currency_type VARCHAR(24), element1 VARCHAR(24), element2 VARCHAR(24), element3 VARCHAR(24),
  element4 VARCHAR(24), element5 VARCHAR(24), exchange_rate DOUBLE, from_period VARCHAR(24),
  history_ref VARCHAR(24), journal_amount DOUBLE, journal_date DATETIME, journal_desc VARCHAR(24),
  journal_number VARCHAR(24), multidiv VARCHAR(24), nl_contra VARCHAR(24), nlyear VARCHAR(24),
  origin VARCHAR(24), post_date DATETIME, posting_code VARCHAR(24), pre_base_amt DOUBLE,
  pre_rept_amt DOUBLE, report_amount DOUBLE, revalue_status VARCHAR(24), seq VARCHAR(24),
  source1 VARCHAR(24), source2 VARCHAR(24), spare VARCHAR(24), trans_period VARCHAR(24),
  transaction_date DATETIME, transaction_group VARCHAR(24), vat_code VARCHAR(24),
  project_code VARCHAR(24), expense_code VARCHAR(24)
);

-- PL invoice batches: a row per page of ten lines of an invoice.
CREATE TABLE plinvm (
  batch VARCHAR(24), alpha VARCHAR(24), analysis_codes1 VARCHAR(24), analysis_codes2 VARCHAR(24),
  analysis_codes3 VARCHAR(24), auth_date DATETIME, authoriser VARCHAR(24), control VARCHAR(24),
  currency VARCHAR(24), currency_amount DOUBLE, currency_operator VARCHAR(24),
  currency_type VARCHAR(24), currency_value01 DOUBLE, currency_value02 DOUBLE,
  currency_value03 DOUBLE, currency_value04 DOUBLE, currency_value05 DOUBLE,
  currency_value06 DOUBLE, currency_value07 DOUBLE, currency_value08 DOUBLE,
  currency_value09 DOUBLE, currency_value10 DOUBLE, dated DATETIME, due_date DATETIME,
  effective_date DATETIME, exchange_rate DOUBLE, fixed_rate VARCHAR(24),
  goods_vat_ind01 VARCHAR(24), goods_vat_ind02 VARCHAR(24), goods_vat_ind03 VARCHAR(24),
  goods_vat_ind04 VARCHAR(24), goods_vat_ind05 VARCHAR(24), goods_vat_ind06 VARCHAR(24),
  goods_vat_ind07 VARCHAR(24), goods_vat_ind08 VARCHAR(24), goods_vat_ind09 VARCHAR(24),
  goods_vat_ind10 VARCHAR(24), item VARCHAR(24), job_code01 VARCHAR(24), job_code02 VARCHAR(24),
  job_code03 VARCHAR(24), job_code04 VARCHAR(24), job_code05 VARCHAR(24), job_code06 VARCHAR(24),
  job_code07 VARCHAR(24), job_code08 VARCHAR(24), job_code09 VARCHAR(24), job_code10 VARCHAR(24),
  job_expense01 VARCHAR(24), job_expense02 VARCHAR(24), job_expense03 VARCHAR(24),
  job_expense04 VARCHAR(24), job_expense05 VARCHAR(24), job_expense06 VARCHAR(24),
  job_expense07 VARCHAR(24), job_expense08 VARCHAR(24), job_expense09 VARCHAR(24),
  job_expense10 VARCHAR(24), local_amount DOUBLE, local_value01 DOUBLE, local_value02 DOUBLE,
  local_value03 DOUBLE, local_value04 DOUBLE, local_value05 DOUBLE, local_value06 DOUBLE,
  local_value07 DOUBLE, local_value08 DOUBLE, local_value09 DOUBLE, local_value10 DOUBLE,
  name VARCHAR(24), nominal_code01 VARCHAR(24), nominal_code02 VARCHAR(24),
  nominal_code03 VARCHAR(24), nominal_code04 VARCHAR(24), nominal_code05 VARCHAR(24),
  nominal_code06 VARCHAR(24), nominal_code07 VARCHAR(24), nominal_code08 VARCHAR(24),
  nominal_code09 VARCHAR(24), nominal_code10 VARCHAR(24), nominal_desc01 VARCHAR(24),
  nominal_desc02 VARCHAR(24), nominal_desc03 VARCHAR(24), nominal_desc04 VARCHAR(24),
  nominal_desc05 VARCHAR(24), nominal_desc06 VARCHAR(24), nominal_desc07 VARCHAR(24),
  nominal_desc08 VARCHAR(24), nominal_desc09 VARCHAR(24), nominal_desc10 VARCHAR(24),
  nominal_vatcode01 VARCHAR(24), nominal_vatcode02 VARCHAR(24), nominal_vatcode03 VARCHAR(24),
  nominal_vatcode04 VARCHAR(24), nominal_vatcode05 VARCHAR(24), nominal_vatcode06 VARCHAR(24),
  nominal_vatcode07 VARCHAR(24), nominal_vatcode08 VARCHAR(24), nominal_vatcode09 VARCHAR(24),
  nominal_vatcode10 VARCHAR(24), our_reference VARCHAR(24), page_no VARCHAR(24),
  period VARCHAR(24), plyear VARCHAR(24), posting_ind VARCHAR(24), posting_sel VARCHAR(24),
  refernce VARCHAR(24), reg_batch VARCHAR(24), reg_status VARCHAR(24), retention_amount DOUBLE,
  sett_category VARCHAR(24), sett_due_date DATETIME, sett_due_date2 DATETIME,
  sett_due_date3 DATETIME, sett_due_date4 DATETIME, settlement_dis DOUBLE, settlement_dis2 DOUBLE,
  settlement_dis3 DOUBLE, settlement_dis4 DOUBLE, short_name VARCHAR(24), supplier VARCHAR(24),
  tax_codes01 VARCHAR(24), tax_codes02 VARCHAR(24), tax_codes03 VARCHAR(24),
  tax_codes04 VARCHAR(24), tax_codes05 VARCHAR(24), tax_codes06 VARCHAR(24),
  tax_codes07 VARCHAR(24), tax_codes08 VARCHAR(24), tax_codes09 VARCHAR(24),
  tax_codes10 VARCHAR(24), userdate DATETIME, username VARCHAR(24), usertime VARCHAR(24),
  vat_amount DOUBLE, last_line_key SMALLINT, line_key01 SMALLINT, line_key02 SMALLINT,
  line_key03 SMALLINT, line_key04 SMALLINT, line_key05 SMALLINT, line_key06 SMALLINT,
  line_key07 SMALLINT, line_key08 SMALLINT, line_key09 SMALLINT, line_key10 SMALLINT
) CHARSET=latin1;

CREATE TABLE plitemextm (
  extra_anal01 VARCHAR(24), extra_anal02 VARCHAR(24), extra_anal03 VARCHAR(24),
  extra_anal04 VARCHAR(24), extra_anal05 VARCHAR(24), extra_date01 DATETIME, extra_date02 DATETIME,
  extra_date03 DATETIME, extra_date04 DATETIME, extra_date05 DATETIME, extra_desc01 VARCHAR(24),
  extra_desc02 VARCHAR(24), extra_desc03 VARCHAR(24), extra_desc04 VARCHAR(24),
  extra_desc05 VARCHAR(24), extra_flag01 VARCHAR(24), extra_flag02 VARCHAR(24),
  extra_flag03 VARCHAR(24), extra_flag04 VARCHAR(24), extra_flag05 VARCHAR(24), extra_num01 DOUBLE,
  extra_num02 DOUBLE, extra_num03 DOUBLE, extra_num04 DOUBLE, extra_num05 DOUBLE,
  invoice_received_d DATETIME, payment_reference VARCHAR(24), item VARCHAR(24),
  supplier VARCHAR(24)
);

-- With DA0370 not installed the supplier's row is read with the seven extra-details columns
-- (SupplierDBHelper binds them DB to DTO unless DA0370 is set).
ALTER TABLE plsuppm ADD COLUMN IF NOT EXISTS surname VARCHAR(32) NOT NULL DEFAULT '', ADD COLUMN IF NOT EXISTS first_name VARCHAR(32) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS date_of_birth DATETIME NULL, ADD COLUMN IF NOT EXISTS place_of_birth VARCHAR(32) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS tax_id_no VARCHAR(20) NOT NULL DEFAULT '', ADD COLUMN IF NOT EXISTS retention_code VARCHAR(3) NOT NULL DEFAULT '',
  ADD COLUMN IF NOT EXISTS vat_register VARCHAR(3) NOT NULL DEFAULT '';
-- The batch audit rows of both ledgers carry the batch's type and status.
ALTER TABLE plbataudm ADD COLUMN batchtype VARCHAR(1) NOT NULL DEFAULT '', ADD COLUMN batchstat VARCHAR(1) NOT NULL DEFAULT '', ADD COLUMN spare VARCHAR(10) NOT NULL DEFAULT '';
ALTER TABLE slbataudm ADD COLUMN batchtype VARCHAR(1) NOT NULL DEFAULT '', ADD COLUMN batchstat VARCHAR(1) NOT NULL DEFAULT '', ADD COLUMN spare VARCHAR(10) NOT NULL DEFAULT '';
CREATE TABLE planalm (supplier VARCHAR(8), invoice VARCHAR(10), line VARCHAR(5), analysis1 VARCHAR(10), analysis2 VARCHAR(10), analysis3 VARCHAR(10));
CREATE TABLE plitemm (supplier VARCHAR(8), item VARCHAR(10), our_reference VARCHAR(10), kind VARCHAR(1), dated DATETIME, due_date DATETIME,
  amount DOUBLE, vat_amount DOUBLE, unall_amount DOUBLE, local_amount DOUBLE, period VARCHAR(2), plyear VARCHAR(4), refernce VARCHAR(20));
CREATE TABLE poinvhm (supplier VARCHAR(8), invoice VARCHAR(10), batch_number VARCHAR(10));
CREATE TABLE pouserm (id VARCHAR(10), name VARCHAR(30), allow_requisition CHAR(1), allow_budget CHAR(1), allow_buyer CHAR(1),
  allow_final CHAR(1), allow_invoice CHAR(1));

CREATE TABLE plinvpsm (
  batch VARCHAR(24), supplier VARCHAR(24), item VARCHAR(24), page_no VARCHAR(24),
  pay_indicator VARCHAR(24), dispute_code VARCHAR(24), dispute_date DATETIME,
  dispute_time VARCHAR(24), dispute_comments1 VARCHAR(24), dispute_comments2 VARCHAR(24),
  dispute_comments3 VARCHAR(24), dispute_comments4 VARCHAR(24), dispute_comments5 VARCHAR(24)
);

-- SL invoice batches: a row per page of ten lines of an invoice.
CREATE TABLE slinvm (
  batch VARCHAR(24), alpha VARCHAR(24), analysis_codes1 VARCHAR(24), analysis_codes2 VARCHAR(24),
  analysis_codes3 VARCHAR(24), control VARCHAR(24), currency VARCHAR(24),
  currency_amounts01 DOUBLE, currency_amounts02 DOUBLE, currency_amounts03 DOUBLE,
  currency_amounts04 DOUBLE, currency_amounts05 DOUBLE, currency_amounts06 DOUBLE,
  currency_amounts07 DOUBLE, currency_amounts08 DOUBLE, currency_amounts09 DOUBLE,
  currency_amounts10 DOUBLE, currency_operator VARCHAR(24), currency_type VARCHAR(24),
  customer VARCHAR(24), customer_order_num VARCHAR(24), dated DATETIME, description01 VARCHAR(24),
  description02 VARCHAR(24), description03 VARCHAR(24), description04 VARCHAR(24),
  description05 VARCHAR(24), description06 VARCHAR(24), description07 VARCHAR(24),
  description08 VARCHAR(24), description09 VARCHAR(24), description10 VARCHAR(24),
  direct_debit VARCHAR(24), disc_sett_date DATETIME, disc_sett_date2 DATETIME,
  disc_sett_date3 DATETIME, disc_sett_date4 DATETIME, discount_value DOUBLE,
  discount_value2 DOUBLE, discount_value3 DOUBLE, discount_value4 DOUBLE, due_date DATETIME,
  effective_date DATETIME, exchange_rate DOUBLE, fixed_rate VARCHAR(24),
  goods_vat_ind01 VARCHAR(24), goods_vat_ind02 VARCHAR(24), goods_vat_ind03 VARCHAR(24),
  goods_vat_ind04 VARCHAR(24), goods_vat_ind05 VARCHAR(24), goods_vat_ind06 VARCHAR(24),
  goods_vat_ind07 VARCHAR(24), goods_vat_ind08 VARCHAR(24), goods_vat_ind09 VARCHAR(24),
  goods_vat_ind10 VARCHAR(24), item VARCHAR(24), job_codes01 VARCHAR(24), job_codes02 VARCHAR(24),
  job_codes03 VARCHAR(24), job_codes04 VARCHAR(24), job_codes05 VARCHAR(24),
  job_codes06 VARCHAR(24), job_codes07 VARCHAR(24), job_codes08 VARCHAR(24),
  job_codes09 VARCHAR(24), job_codes10 VARCHAR(24), job_exp_codes01 VARCHAR(24),
  job_exp_codes02 VARCHAR(24), job_exp_codes03 VARCHAR(24), job_exp_codes04 VARCHAR(24),
  job_exp_codes05 VARCHAR(24), job_exp_codes06 VARCHAR(24), job_exp_codes07 VARCHAR(24),
  job_exp_codes08 VARCHAR(24), job_exp_codes09 VARCHAR(24), job_exp_codes10 VARCHAR(24),
  local_amounts01 DOUBLE, local_amounts02 DOUBLE, local_amounts03 DOUBLE, local_amounts04 DOUBLE,
  local_amounts05 DOUBLE, local_amounts06 DOUBLE, local_amounts07 DOUBLE, local_amounts08 DOUBLE,
  local_amounts09 DOUBLE, local_amounts10 DOUBLE, name VARCHAR(24), nominal_codes01 VARCHAR(24),
  nominal_codes02 VARCHAR(24), nominal_codes03 VARCHAR(24), nominal_codes04 VARCHAR(24),
  nominal_codes05 VARCHAR(24), nominal_codes06 VARCHAR(24), nominal_codes07 VARCHAR(24),
  nominal_codes08 VARCHAR(24), nominal_codes09 VARCHAR(24), nominal_codes10 VARCHAR(24),
  page_no VARCHAR(24), payment_method VARCHAR(24), period VARCHAR(24), posting_ind VARCHAR(24),
  refernce VARCHAR(24), sales_type VARCHAR(24), sett_category VARCHAR(24), short_name VARCHAR(24),
  slyear VARCHAR(24), tax_codes01 VARCHAR(24), tax_codes02 VARCHAR(24), tax_codes03 VARCHAR(24),
  tax_codes04 VARCHAR(24), tax_codes05 VARCHAR(24), tax_codes06 VARCHAR(24),
  tax_codes07 VARCHAR(24), tax_codes08 VARCHAR(24), tax_codes09 VARCHAR(24),
  tax_codes10 VARCHAR(24), total_amount DOUBLE, total_local_amt DOUBLE, total_vat DOUBLE,
  userdate DATETIME, username VARCHAR(24), usertime VARCHAR(24), vat_codes01 VARCHAR(24),
  vat_codes02 VARCHAR(24), vat_codes03 VARCHAR(24), vat_codes04 VARCHAR(24),
  vat_codes05 VARCHAR(24), vat_codes06 VARCHAR(24), vat_codes07 VARCHAR(24),
  vat_codes08 VARCHAR(24), vat_codes09 VARCHAR(24), vat_codes10 VARCHAR(24),
  last_line_key SMALLINT, line_key01 SMALLINT, line_key02 SMALLINT, line_key03 SMALLINT,
  line_key04 SMALLINT, line_key05 SMALLINT, line_key06 SMALLINT, line_key07 SMALLINT,
  line_key08 SMALLINT, line_key09 SMALLINT, line_key10 SMALLINT
) CHARSET=latin1;

CREATE TABLE slitemextm (
  extra_anal01 VARCHAR(24), extra_anal02 VARCHAR(24), extra_anal03 VARCHAR(24),
  extra_anal04 VARCHAR(24), extra_anal05 VARCHAR(24), extra_date01 DATETIME, extra_date02 DATETIME,
  extra_date03 DATETIME, extra_date04 DATETIME, extra_date05 DATETIME, extra_desc01 VARCHAR(24),
  extra_desc02 VARCHAR(24), extra_desc03 VARCHAR(24), extra_desc04 VARCHAR(24),
  extra_desc05 VARCHAR(24), extra_flag01 VARCHAR(24), extra_flag02 VARCHAR(24),
  extra_flag03 VARCHAR(24), extra_flag04 VARCHAR(24), extra_flag05 VARCHAR(24), extra_num01 DOUBLE,
  extra_num02 DOUBLE, extra_num03 DOUBLE, extra_num04 DOUBLE, extra_num05 DOUBLE,
  invoice_rec_date DATETIME, payment_reference VARCHAR(24), item_no VARCHAR(24),
  customer VARCHAR(24)
);

-- The project and expense codes of the lines of an SL invoice page (with PR installed).
CREATE TABLE prsim (
  acc_num VARCHAR(24), batch_num VARCHAR(24), delimiter VARCHAR(24), expcode01 VARCHAR(24),
  expcode02 VARCHAR(24), expcode03 VARCHAR(24), expcode04 VARCHAR(24), expcode05 VARCHAR(24),
  expcode06 VARCHAR(24), expcode07 VARCHAR(24), expcode08 VARCHAR(24), expcode09 VARCHAR(24),
  expcode10 VARCHAR(24), inv_num VARCHAR(24), jobcode01 VARCHAR(24), jobcode02 VARCHAR(24),
  jobcode03 VARCHAR(24), jobcode04 VARCHAR(24), jobcode05 VARCHAR(24), jobcode06 VARCHAR(24),
  jobcode07 VARCHAR(24), jobcode08 VARCHAR(24), jobcode09 VARCHAR(24), jobcode10 VARCHAR(24),
  page_num VARCHAR(24)
);

-- A rate is inserted with the description and frequency of its currency.
-- Its row stamp (a SQL Server rowversion) is read with it and is never NULL.
ALTER TABLE ceratem ADD COLUMN currency_desc VARCHAR(30) NOT NULL DEFAULT '', ADD COLUMN frequency VARCHAR(1) NOT NULL DEFAULT '',
  MODIFY rowstamp VARBINARY(8) NOT NULL DEFAULT 0x0000000000000001;
-- The customer's row is read with the VAT register of slcustgm, which DBHelper still reads when
-- DA0370 is not installed and the join is left out.
ALTER TABLE slcustm ADD COLUMN IF NOT EXISTS vat_register VARCHAR(3) NOT NULL DEFAULT '';
-- The VAT state header of an SL invoice, the intrastat details of its lines, their analysis codes,
-- and the VAT register (DA0370) and extended rate (DA0659) rows of its pages.
CREATE TABLE slinvhem (batch VARCHAR(6), batch_no VARCHAR(6), customer VARCHAR(8), item VARCHAR(10), ovatstate VARCHAR(3),
  cvatstate VARCHAR(3), ecvatreg VARCHAR(15), ssdstate VARCHAR(3), spare VARCHAR(5));
CREATE TABLE slinvdem (trankey VARCHAR(29), commodity VARCHAR(12), country_orig VARCHAR(3), cssdstate VARCHAR(3), delterms VARCHAR(3),
  heldhere VARCHAR(1), locvalprocess DOUBLE, nature VARCHAR(2), procind VARCHAR(1), product_gfp VARCHAR(20), statind VARCHAR(1),
  suppunitqty DOUBLE, transportmode VARCHAR(1), trnvalprocess DOUBLE, weightkg DOUBLE, wh_gfp VARCHAR(2), ssdstate VARCHAR(3), spare VARCHAR(4));
CREATE TABLE slanalm (customer VARCHAR(10), invoice VARCHAR(10), line VARCHAR(10), analysis1 VARCHAR(10), analysis2 VARCHAR(10), analysis3 VARCHAR(10));
CREATE TABLE slinvgm (batch VARCHAR(6), customer VARCHAR(8), item VARCHAR(10), page_no VARCHAR(4), vat_register VARCHAR(3),
  normal_register VARCHAR(3), vat_type VARCHAR(1));
CREATE TABLE slinvem (batch VARCHAR(6), customer VARCHAR(8), item VARCHAR(10), page_no VARCHAR(4), exchange_rate1 DOUBLE,
  exchange_rate2 DOUBLE, operator_1 VARCHAR(1), operator_2 VARCHAR(1));

-- Cash book batches: a row per page of ten lines of a receipt or payment (kind R or P).
CREATE TABLE cbbatchm (
  account VARCHAR(24), account_no VARCHAR(24), address1 VARCHAR(24), address2 VARCHAR(24),
  address3 VARCHAR(24), address4 VARCHAR(24), amount01 DOUBLE, amount02 DOUBLE, amount03 DOUBLE,
  amount04 DOUBLE, amount05 DOUBLE, amount06 DOUBLE, amount07 DOUBLE, amount08 DOUBLE,
  amount09 DOUBLE, amount10 DOUBLE, analysis1 VARCHAR(24), analysis2 VARCHAR(24),
  analysis3 VARCHAR(24), bank_branch VARCHAR(24), bank_name VARCHAR(24), batch_no VARCHAR(24),
  cbyear VARCHAR(24), cheque_no VARCHAR(24), dated DATETIME, effective_date DATETIME,
  gorv01 VARCHAR(24), gorv02 VARCHAR(24), gorv03 VARCHAR(24), gorv04 VARCHAR(24),
  gorv05 VARCHAR(24), gorv06 VARCHAR(24), gorv07 VARCHAR(24), gorv08 VARCHAR(24),
  gorv09 VARCHAR(24), gorv10 VARCHAR(24), kind VARCHAR(24), name VARCHAR(24),
  narrative01 VARCHAR(24), narrative02 VARCHAR(24), narrative03 VARCHAR(24),
  narrative04 VARCHAR(24), narrative05 VARCHAR(24), narrative06 VARCHAR(24),
  narrative07 VARCHAR(24), narrative08 VARCHAR(24), narrative09 VARCHAR(24),
  narrative10 VARCHAR(24), nl_codes01 VARCHAR(24), nl_codes02 VARCHAR(24), nl_codes03 VARCHAR(24),
  nl_codes04 VARCHAR(24), nl_codes05 VARCHAR(24), nl_codes06 VARCHAR(24), nl_codes07 VARCHAR(24),
  nl_codes08 VARCHAR(24), nl_codes09 VARCHAR(24), nl_codes10 VARCHAR(24), page_no VARCHAR(24),
  pay_type VARCHAR(24), period VARCHAR(24), post_period VARCHAR(24), posted_ind VARCHAR(24),
  sort_code VARCHAR(24), supplier VARCHAR(24), total_amount DOUBLE, vat_age01 VARCHAR(24),
  vat_age02 VARCHAR(24), vat_age03 VARCHAR(24), vat_age04 VARCHAR(24), vat_age05 VARCHAR(24),
  vat_age06 VARCHAR(24), vat_age07 VARCHAR(24), vat_age08 VARCHAR(24), vat_age09 VARCHAR(24),
  vat_age10 VARCHAR(24), vat_codes01 VARCHAR(24), vat_codes02 VARCHAR(24), vat_codes03 VARCHAR(24),
  vat_codes04 VARCHAR(24), vat_codes05 VARCHAR(24), vat_codes06 VARCHAR(24),
  vat_codes07 VARCHAR(24), vat_codes08 VARCHAR(24), vat_codes09 VARCHAR(24),
  vat_codes10 VARCHAR(24), vat_ind VARCHAR(24), vatable_amt01 DOUBLE, vatable_amt02 DOUBLE,
  vatable_amt03 DOUBLE, vatable_amt04 DOUBLE, vatable_amt05 DOUBLE, vatable_amt06 DOUBLE,
  vatable_amt07 DOUBLE, vatable_amt08 DOUBLE, vatable_amt09 DOUBLE, vatable_amt10 DOUBLE,
  vatcode01 VARCHAR(24), vatcode02 VARCHAR(24), vatcode03 VARCHAR(24), vatcode04 VARCHAR(24),
  vatcode05 VARCHAR(24), vatcode06 VARCHAR(24), vatcode07 VARCHAR(24), vatcode08 VARCHAR(24),
  vatcode09 VARCHAR(24), vatcode10 VARCHAR(24), address5 VARCHAR(24), address6 VARCHAR(24)
) CHARSET=latin1;

-- The project and expense codes of a cash book page (with PR installed).
CREATE TABLE prcbm (
  batch_num VARCHAR(24), chq_num VARCHAR(24), expcode01 VARCHAR(24), expcode02 VARCHAR(24),
  expcode03 VARCHAR(24), expcode04 VARCHAR(24), expcode05 VARCHAR(24), expcode06 VARCHAR(24),
  expcode07 VARCHAR(24), expcode08 VARCHAR(24), expcode09 VARCHAR(24), expcode10 VARCHAR(24),
  jobcode01 VARCHAR(24), jobcode02 VARCHAR(24), jobcode03 VARCHAR(24), jobcode04 VARCHAR(24),
  jobcode05 VARCHAR(24), jobcode06 VARCHAR(24), jobcode07 VARCHAR(24), jobcode08 VARCHAR(24),
  jobcode09 VARCHAR(24), jobcode10 VARCHAR(24), page_num VARCHAR(24), suppcode VARCHAR(24)
);

-- The VAT register and non-recoverable VAT of a cash book page (DA0370).
CREATE TABLE cbbatchgm (
  base_vat_amount01 DOUBLE, base_vat_amount02 DOUBLE, base_vat_amount03 DOUBLE,
  base_vat_amount04 DOUBLE, base_vat_amount05 DOUBLE, base_vat_amount06 DOUBLE,
  base_vat_amount07 DOUBLE, base_vat_amount08 DOUBLE, base_vat_amount09 DOUBLE,
  base_vat_amount10 DOUBLE, batch_no VARCHAR(24), cheque_no VARCHAR(24), non_recov_vat01 DOUBLE,
  non_recov_vat02 DOUBLE, non_recov_vat03 DOUBLE, non_recov_vat04 DOUBLE, non_recov_vat05 DOUBLE,
  non_recov_vat06 DOUBLE, non_recov_vat07 DOUBLE, non_recov_vat08 DOUBLE, non_recov_vat09 DOUBLE,
  non_recov_vat10 DOUBLE, page_no VARCHAR(24), supplier VARCHAR(24), vat_register VARCHAR(24)
);

-- The extended rates of a cash book page (DA0659), the batch audit, the banks and the VAT registers
-- that cheque numbers are checked against.
CREATE TABLE cbbatchem (batch_no VARCHAR(8), cheque_no VARCHAR(10), supplier VARCHAR(8), exrate1 DOUBLE, exrate2 DOUBLE, exop1 VARCHAR(1),
  exop2 VARCHAR(1), page_no VARCHAR(4));
CREATE TABLE cbbataudm (batchno VARCHAR(8) NOT NULL PRIMARY KEY, batchtype VARCHAR(1), batchstat VARCHAR(1), spare VARCHAR(10));
CREATE TABLE cbbankm (account VARCHAR(8) NOT NULL PRIMARY KEY, name VARCHAR(30), currency VARCHAR(3), nl_code VARCHAR(16),
  rec_suspense VARCHAR(16), pay_suspense VARCHAR(16), analysis1 VARCHAR(10), analysis2 VARCHAR(10), analysis3 VARCHAR(10), sort_code VARCHAR(8));
CREATE TABLE cevatrgm (transaction_no VARCHAR(10), source_type_1 VARCHAR(2), cust_supp_code VARCHAR(8), company VARCHAR(10), year_period_1 VARCHAR(6));
CREATE TABLE cevatregm (transaction_no VARCHAR(10), source_type_1 VARCHAR(2), cust_supp_code VARCHAR(8), company VARCHAR(10), year_period_1 VARCHAR(6));
-- Control accounts of the ledgers (sectn R or P) by the keys the SLCONTMETH / PLCONTMETH method picks;
-- the demo company has no rows.
CREATE TABLE cecontm (sectn VARCHAR(1) NOT NULL, account_type VARCHAR(3) NOT NULL DEFAULT '', transaction_type VARCHAR(24) NOT NULL DEFAULT '',
  currency VARCHAR(3) NOT NULL DEFAULT '', control_account VARCHAR(16) NOT NULL DEFAULT '', auth_sett_disc VARCHAR(16) NOT NULL DEFAULT '',
  unauth_sett_disc VARCHAR(16) NOT NULL DEFAULT '', interest_charge VARCHAR(16) NOT NULL DEFAULT '', exchange_diff VARCHAR(16) NOT NULL DEFAULT '',
  journal_account VARCHAR(16) NOT NULL DEFAULT '');

-- Cost of sale codes: the nominal accounts of a pair of sales and stock G/L categories; cos_code, the
-- two together, is their key.
CREATE TABLE stcosm (sales_nl_cat VARCHAR(3) NOT NULL, stock_nl_cat VARCHAR(3) NOT NULL,
  cos_code VARCHAR(6) AS (CONCAT(sales_nl_cat, stock_nl_cat)) PERSISTENT, description VARCHAR(30) NOT NULL DEFAULT '',
  cos_account VARCHAR(16) NOT NULL DEFAULT '', sales_account VARCHAR(16) NOT NULL DEFAULT '', stock_account VARCHAR(16) NOT NULL DEFAULT '',
  PRIMARY KEY (sales_nl_cat, stock_nl_cat));

-- The sales ledger's items with what is still to be allocated, the allocations of both ledgers
-- (an allocation against an item reduces it, so it is stored negative) and their disputes.
CREATE TABLE slitemm (customer VARCHAR(8) NOT NULL, item_no VARCHAR(10) NOT NULL, kind VARCHAR(1) NOT NULL DEFAULT 'I',
  dated DATETIME NULL, due_date DATETIME NULL, amount DOUBLE NOT NULL DEFAULT 0, vat_amount DOUBLE NOT NULL DEFAULT 0,
  unall_amount DOUBLE NOT NULL DEFAULT 0, period VARCHAR(2) NOT NULL DEFAULT '', slyear VARCHAR(4) NOT NULL DEFAULT '',
  refernce VARCHAR(20) NOT NULL DEFAULT '', customer_order_num VARCHAR(20) NOT NULL DEFAULT '', PRIMARY KEY (customer, item_no));
CREATE TABLE slallocm (customer VARCHAR(8), transaction_item VARCHAR(10), batch_item_no VARCHAR(10), allocated_amount DOUBLE,
  allocation_date DATETIME);
CREATE TABLE plallocm (customer VARCHAR(8), transaction_item VARCHAR(10), batch_item_no VARCHAR(10), allocated_amount DOUBLE,
  allocation_date DATETIME);
CREATE TABLE sldispm (open_item_key VARCHAR(18), dispute_code VARCHAR(3), dispute_date DATETIME, dispute_time VARCHAR(8),
  dispute_comments1 VARCHAR(60), dispute_comments2 VARCHAR(60), dispute_comments3 VARCHAR(60), dispute_comments4 VARCHAR(60),
  dispute_comments5 VARCHAR(60));
CREATE TABLE pldispm LIKE sldispm;

-- The budgets of the posting codes, by period.
CREATE TABLE nlforcm (
  budget_code VARCHAR(24), nominal_code VARCHAR(24), base_amount00 DOUBLE, base_amount01 DOUBLE,
  base_amount02 DOUBLE, base_amount03 DOUBLE, base_amount04 DOUBLE, base_amount05 DOUBLE,
  base_amount06 DOUBLE, base_amount07 DOUBLE, base_amount08 DOUBLE, base_amount09 DOUBLE,
  base_amount10 DOUBLE, base_amount11 DOUBLE, base_amount12 DOUBLE, base_amount13 DOUBLE,
  base_amount14 DOUBLE, base_amount15 DOUBLE, base_amount16 DOUBLE, base_amount17 DOUBLE,
  base_amount_for00 DOUBLE, base_amount_for01 DOUBLE, base_amount_for02 DOUBLE,
  base_amount_for03 DOUBLE, base_amount_for04 DOUBLE, base_amount_for05 DOUBLE,
  base_amount_for06 DOUBLE, base_amount_for07 DOUBLE, base_amount_for08 DOUBLE,
  base_amount_for09 DOUBLE, base_amount_for10 DOUBLE, base_amount_for11 DOUBLE,
  base_amount_for12 DOUBLE, base_amount_for13 DOUBLE, base_amount_for14 DOUBLE,
  base_amount_for15 DOUBLE, base_amount_for16 DOUBLE, base_amount_for17 DOUBLE, adjustment DOUBLE,
  opening_bal DOUBLE
);

-- Demo rows.
INSERT IGNORE INTO sysdirm (system_key, key_value, description) VALUES
  ('BASECURR', 'GBP', 'Base currency'),
  ('CODCOMPANY', 'DEMO', 'Company code'),
  ('NL_INSTAL', 'YES', 'Nominal ledger installed'),
  ('NLSEQJRN', 'NO', 'Sequential journal numbers'),
  ('NLLASTJRN', '00000120', 'Last NL journal'),
  ('NLROUNDTOL', '0.05', 'Journal rounding tolerance'),
  ('NLROUNDACC', '100-2200', 'Journal rounding account'),
  ('NLFIXIND', 'N', 'Fixed rate indicator'),
  ('NLPREVPOST', 'NO', 'Post to earlier years'),
  ('NLOPENPOST', 'NO', 'Opening balance journals'),
  ('NLADJOPEN', 'NO', 'Adjustment journals'),
  ('NLJRNYEARO', 'NO', 'Opening balance journal check'),
  ('NLJRNYEARA', 'NO', 'Adjustment journal check'),
  ('NLEFFDATE', 'NO', 'Effective dates'),
  ('NLDOCNL', 'NO', 'Document links'),
  ('NLVATLINES', 'NO', 'Goods and VAT lines'),
  ('SLPERS', '-1 TO +1', 'Sales periods open for posting'),
  ('SLCURRTYPE', 'SPT', 'Sales currency type'),
  ('SLMULTCOMP', 'NO', 'Sales multi-company'),
  ('PLPERS', '-1 TO +1', 'Purchase periods open for posting'),
  ('PLCURRTYPE', 'SPT', 'Purchase currency type'),
  ('PLMULTCOMP', 'NO', 'Purchase multi-company'),
  ('CBPERS', '-1 TO +1', 'Cash book periods open for posting'),
  ('CBCURRTYPE', 'SPT', 'Cash book currency type'),
  ('ECSTATE', 'GB', 'EC state of the company'),
  ('PRPOSTMISS', 'ERROR', 'Missing project posting'),
  ('PO_INSTAL', 'NO', 'Purchase orders installed'),
  ('POPLAUTVAL', 'NO', 'Authorise PL invoices'),
  ('CEPENDVAT', '100-2200', 'Pending VAT account'),
  ('CECONTVAT', '100-2200', 'VAT control account'),
  ('PLPAYTERMS', 'I30', 'Purchase payment terms'),
  ('PLNLCONTRL', '100-2100', 'Creditors control'),
  ('PLLASTINVA', '', 'Last alphanumeric PL invoice batch'),
  ('PLINVNFORM', '0000000000', 'PL invoice number format'),
  ('PLLASTINVN', '0000000500', 'Last PL invoice number'),
  ('PLOURIFORM', 'OR####', 'PL invoice our reference format'),
  ('PLLASTOURI', 'OR0010', 'Last PL invoice our reference'),
  ('PLOURCFORM', 'OC####', 'PL credit note our reference format'),
  ('PLLASTOURC', 'OC0004', 'Last PL credit note our reference'),
  ('SLPAYTERMS', 'I30', 'Sales payment terms'),
  ('SLNLCONTRL', '100-1100', 'Debtors control'),
  ('SLLASTINVA', '', 'Last alphanumeric SL invoice batch'),
  ('SLCREDCAT', 'I30', 'Sales payment terms of customers with no credit category'),
  ('CBLASTREC', '00000010', 'Last cash book receipts batch'),
  ('CBLASTPAY', '00000020', 'Last cash book payments batch'),
  ('CBDEFBANK', 'B01', 'Default bank'),
  ('CBSUSPENSE', 'NO', 'Post to suspense accounts');
INSERT INTO nltranm (journal_number, journal_desc, trans_period, nlyear, transaction_group, seq, posting_code, journal_amount,
  currency_amount, currency_code, exchange_rate, journal_date, transaction_date, post_date, origin, vat_code, source1, source2) VALUES
  ('00000100', 'Rent accrual', '02', '2026', 'TG0001', '000001', '100-5000', 250, 250, 'GBP', 1, '2026-02-28', '2026-02-28', '2026-02-28', 'NL', '', '', ''),
  ('00000100', 'Rent accrual', '02', '2026', 'TG0001', '000002', '100-4000', -250, -250, 'GBP', 1, '2026-02-28', '2026-02-28', '2026-02-28', 'NL', '', '', '');
INSERT INTO nlaccm (account_code, description, kind) VALUES ('6000', 'Stationery', 'P'), ('1100', 'Debtors control', 'B'), ('2100', 'Creditors control', 'B');
INSERT INTO nlmastm (nominal_code, description, kind, cost_code, account_code, status) VALUES
  ('100-6000', 'Stationery head office', 'P', '100', '6000', 'N'),
  ('100-1100', 'Debtors control', 'B', '100', '1100', 'N'),
  ('100-2100', 'Creditors control', 'B', '100', '2100', 'N');
UPDATE plbataudm SET batchtype = 'I', batchstat = 'P' WHERE batchno = 'PI0007';
UPDATE slbataudm SET batchtype = 'I', batchstat = 'P' WHERE batchno = 'SI0041';
INSERT INTO cbbankm (account, name, currency, nl_code, rec_suspense, pay_suspense, analysis1, analysis2, analysis3, sort_code) VALUES
  ('B01', 'Current account', 'GBP', '100-1200', '', '', '', '', '', '20-00-00');
INSERT INTO nlmastm (nominal_code, description, kind, cost_code, account_code, status) VALUES ('100-1200', 'Bank current account', 'B', '100', '1200', 'N');
INSERT INTO nlaccm (account_code, description, kind) VALUES ('1200', 'Bank', 'B');
-- Currency years are kept in two digits (CurrencyFactory and the exchange rates module read 2026 as 26);
-- rates by period have frequency P.
INSERT INTO cencurm (currency_base, currency_year, currency_code, currency_type, currency_desc, type_desc, frequency, decimal_places) VALUES
  ('GBP', '26', 'GBP', 'SPT', 'Pound sterling', 'Spot', 'P', 2),
  ('GBP', '26', 'EUR', 'SPT', 'Euro', 'Spot', 'P', 2),
  ('GBP', '26', 'USD', 'SPT', 'US dollar', 'Spot', 'P', 2);
INSERT INTO ceratem (currency_base, currency_year, currency_code, currency_type, period, spot_date, exchange_rate) VALUES
  ('GBP', '26', 'EUR', 'SPT', '03', '', 1.15),
  ('GBP', '26', 'USD', 'SPT', '03', '', 1.25);
INSERT INTO stcosm (sales_nl_cat, stock_nl_cat, description, cos_account, sales_account, stock_account) VALUES
  ('A', 'W', 'Trade sales of widgets', '100-5000', '100-4000', '100-2200');
INSERT INTO slitemm (customer, item_no, kind, dated, due_date, amount, vat_amount, unall_amount, period, slyear) VALUES
  ('C001', 'INVA', 'I', '2026-03-05', '2026-04-04', 120, 20, 100, '03', '2026'),
  ('C001', 'INVB', 'I', '2026-02-10', '2026-03-12', 60, 10, 60, '02', '2026'),
  ('C001', 'INVC', 'I', '2025-11-20', '2025-12-20', 30, 5, 30, '11', '2025'),
  ('C001', 'INVD', 'I', '2026-01-15', '2026-02-14', 40, 0, 0, '01', '2026');
INSERT INTO slallocm (customer, transaction_item, batch_item_no, allocated_amount, allocation_date) VALUES
  ('C001', 'INVA', 'CHQ900', -20, '2026-03-10');
INSERT INTO sldispm (open_item_key, dispute_code, dispute_date, dispute_time, dispute_comments1, dispute_comments2, dispute_comments3,
  dispute_comments4, dispute_comments5) VALUES ('C001    INVB', 'Q', '2026-03-01', '10:00:00', 'Price ', 'queried', '', '', '');
INSERT INTO plitemm (supplier, item, our_reference, kind, dated, due_date, amount, vat_amount, unall_amount, local_amount, period, plyear, refernce) VALUES
  ('S001', 'PINV1', 'OR0001', 'I', '2026-03-02', '2026-05-15', 50, 0, 50, 50, '03', '2026', ''),
  ('S001', 'PINV2', 'OR0002', 'I', '2026-03-20', '2026-04-10', 25, 0, 25, 25, '03', '2026', '');
INSERT INTO nlforcm (budget_code, nominal_code, base_amount01, base_amount02, base_amount03) VALUES ('BUD1', '100-4000', -300, -300, -300);
