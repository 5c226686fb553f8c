-- A small demo company: its system keys, calendar, currencies, VAT codes, nominal codes and a few
-- accounts, stock items and one purchase order.
INSERT INTO sysdirm (system_key, key_value, description) VALUES
  ('NLBASECURR', 'GBP', 'Base currency'),
  ('NLCURRTYPE', 'SPT', 'Nominal currency type'),
  ('NLYEAR', '2026', 'Nominal current year'),
  ('NLPERIOD', '3', 'Nominal current period'),
  ('NLPERS', '-1 TO +1', 'Nominal periods open for posting'),
  ('SLYEAR', '2026', 'Sales current year'),
  ('SLPERIOD', '3', 'Sales current period'),
  ('PLYEAR', '2026', 'Purchase current year'),
  ('PLPERIOD', '3', 'Purchase current period'),
  ('CBYEAR', '2026', 'Cash book current year'),
  ('CBPERIOD', '3', 'Cash book current period'),
  ('LASTPERIOD', '12', 'Periods in a year'),
  ('FINPERCAL', 'STD', 'Financial period calendar'),
  ('NLCCSTR', '3', 'Cost centre structure'),
  ('NLACSTR', '4', 'Account code structure'),
  ('PREXPSTR', '4', 'Project expense code structure'),
  ('PRREVSTR', '4', 'Project revenue code structure'),
  ('CEVATROUND', 'NONE', 'VAT rounding'),
  ('CESETTDISC', 'NO', 'Settlement discount before VAT'),
  ('PR_INSTAL', 'NO', 'Projects installed'),
  ('NLAUTO', 'NO', 'Create posting codes automatically'),
  ('POSTCODE', 'O', 'Postcode line'),
  ('INTUSER', 'EXCEL', 'Interface user'),
  ('SLLASTINV', '0041', 'Last sales invoice batch'),
  ('PLLASTINV', '0007', 'Last purchase invoice batch');

INSERT INTO ExcelCompanies (Company, Description, Server, DBName) VALUES
  ('DEMO', 'Demo company', 'localhost', 'ixlevo');

INSERT INTO cecaldrm (calendar, calendar_year, calendar_period, period_date, calendar_description) VALUES
  ('STD', '2026', '01', '20260101', 'January'), ('STD', '2026', '02', '20260201', 'February'),
  ('STD', '2026', '03', '20260301', 'March'), ('STD', '2026', '04', '20260401', 'April'),
  ('STD', '2026', '05', '20260501', 'May'), ('STD', '2026', '06', '20260601', 'June'),
  ('STD', '2026', '07', '20260701', 'July'), ('STD', '2026', '08', '20260801', 'August'),
  ('STD', '2026', '09', '20260901', 'September'), ('STD', '2026', '10', '20261001', 'October'),
  ('STD', '2026', '11', '20261101', 'November'), ('STD', '2026', '12', '20261201', 'December'),
  ('STD', '2027', '01', '20270101', 'January');

INSERT INTO cencurm (currency_base, currency_year, currency_code, currency_type, currency_desc, type_desc, frequency, decimal_places) VALUES
  ('GBP', '2026', 'GBP', 'SPT', 'Pound sterling', 'Spot', 'D', 2),
  ('GBP', '2026', 'EUR', 'SPT', 'Euro', 'Spot', 'D', 2),
  ('GBP', '2026', 'USD', 'SPT', 'US dollar', 'Spot', 'D', 2);

INSERT INTO ceratem (currency_base, currency_year, currency_code, currency_type, period, spot_date, exchange_rate) VALUES
  ('GBP', '2026', 'EUR', 'SPT', '03', '', 1.15),
  ('GBP', '2026', 'USD', 'SPT', '03', '', 1.25);

INSERT INTO cevatm (vat_code, description, percentage, input_output, control_acct) VALUES
  ('1', 'Standard', 20, 'O', '100-2200'),
  ('2', 'Zero rated', 0, 'O', '100-2200'),
  ('3', 'Reduced', 5, 'O', '100-2200');

INSERT INTO cerrulem (round_rule, description, round_method, use_trans_dp, smallest_unit) VALUES
  ('N', 'Nearest penny', 'N', 'T', 0.01);

INSERT INTO cenatypem (kind, valid) VALUES ('006', 'Y'), ('005', 'Y'), ('001', 'Y'), ('082', 'N');

INSERT INTO cenacodem (kind, code, description) VALUES
  ('006', 'DOM', 'Domestic'), ('006', 'EU', 'European Union'), ('006', 'EXP', 'Export'),
  ('005', 'STD', 'Standard rated'), ('005', 'RED', 'Reduced rate'), ('005', 'ZER', 'Zero rated'),
  ('001', 'EN', 'English'), ('001', 'FR', 'French'), ('052', 'AREA1', 'Northern suppliers');

INSERT INTO cercodem (retention_code, description, retention_type1, percentage1) VALUES ('R5', 'Five per cent retention', 'T', 5);
INSERT INTO ecvregm (ec_state, ec_country, intrastat_country, description) VALUES ('FR', 'FR', 'FR', 'France');

INSERT INTO cesettm (sett_category, days1, percent1) VALUES ('S1', 10, 2.5);

INSERT INTO nlcostm (cost_code, long_description) VALUES ('100', 'Head office'), ('200', 'Branch');
INSERT INTO nlaccm (account_code, description, kind) VALUES
  ('2200', 'VAT control', 'B'), ('4000', 'Sales', 'P'), ('5000', 'Purchases', 'P');
INSERT INTO nlmastm (nominal_code, description, kind, cost_code, account_code, status) VALUES
  ('100-2200', 'VAT control', 'B', '100', '2200', 'N'),
  ('100-4000', 'Sales head office', 'P', '100', '4000', 'N'),
  ('200-4000', 'Sales branch', 'P', '200', '4000', 'N'),
  ('100-5000', 'Purchases head office', 'P', '100', '5000', 'Y');
INSERT INTO nlcodem (posting_code, description, nominal_code01, percentage01) VALUES
  ('SALES', 'Head office sales', '100-4000', 100);

INSERT INTO slbataudm (batchno) VALUES ('SI0041'), ('SI0042');
INSERT INTO plbataudm (batchno) VALUES ('PI0007');

INSERT INTO slcustm (customer, name, alpha, address1, address6, currency) VALUES
  ('C001', 'Anchor Trading', 'ANCHOR', '1 High Street', 'AB1 2CD', 'GBP'),
  ('C002', 'Beacon Supplies', 'BEACON', '2 Low Road', 'EF3 4GH', 'EUR');
INSERT INTO plsuppm (supplier, name, alpha, address1, address6, currency) VALUES
  ('S001', 'Crane Components', 'CRANE', '3 Mill Lane', 'IJ5 6KL', 'GBP');

INSERT INTO stockm (warehouse, product, alpha, description, unit_code, standard_cost) VALUES
  ('01', 'WIDGET', 'WIDGET', 'Widget', 'EACH', 2.5),
  ('01', 'GADGET', 'GADGET', 'Gadget', 'EACH', 7.25);

INSERT INTO poheadm (order_no, supplier, status, currency, date_entered) VALUES
  ('PO0001', 'S001', 'P', 'GBP', '2026-03-02');
INSERT INTO podetm (order_no, order_line_no, line_type, warehouse, product, description, qty_ordered, qty_received, tran_order_qty, tran_recd_qty, orig_qty, tran_orig_orderq, cost_price_u, status, unit_operand, unit_factor) VALUES
  ('PO0001', '   1', 'P', '01', 'WIDGET', 'Widget', 10, 4, 10, 4, 10, 10, 2.5, 'O', '*', 1);
