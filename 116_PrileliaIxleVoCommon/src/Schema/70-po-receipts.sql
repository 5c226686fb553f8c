-- What a PO receipt's save (087 POReceiptsAPI.Save) writes beside the order line and the stock
-- item: the receipt audit that the GRN numbers are checked against (porecp2m, AuditDAO) and its
-- lines (porecp2dm, AuditDetailDAO), the receipts of order lines (porecpm, POReceiptDAO), the
-- stock history (stkhstm), the FIFO/LIFO batch queue (stquem) and the stock nominal movements
-- (stnlmovm, under the column names its insert gives), with the nominal cross-reference the
-- movements' accounts are looked up in (stnlrefm) and the accounts used when it has none.
CREATE TABLE porecp2m (receipt_no VARCHAR(6) NOT NULL PRIMARY KEY, supplier VARCHAR(8), receipt_date DATETIME,
  delivery_no VARCHAR(20), shipping_ref VARCHAR(20), comments VARCHAR(20), lot_number VARCHAR(10), user_id VARCHAR(10));
CREATE TABLE porecp2dm (receipt_no VARCHAR(6) NOT NULL, order_no VARCHAR(10), order_line_no VARCHAR(4),
  qty_received DOUBLE, receipt_value DOUBLE, line_qty_ordered DOUBLE, line_qty_received DOUBLE, line_status VARCHAR(1));
CREATE TABLE porecpm (order_no VARCHAR(10) NOT NULL, order_line_no VARCHAR(4) NOT NULL, sequence_no INT NOT NULL,
  receipt_no VARCHAR(6), warehouse VARCHAR(2), product VARCHAR(20), qty_received DOUBLE, stock_qty DOUBLE,
  unit_cost DOUBLE, receipt_value DOUBLE, more_to_come VARCHAR(1), PRIMARY KEY (order_no, order_line_no, sequence_no));
CREATE TABLE stkhstm (warehouse VARCHAR(2) NOT NULL, product VARCHAR(20) NOT NULL, dated DATETIME NOT NULL,
  sequence_no VARCHAR(6) NOT NULL, batch_number VARCHAR(10), comments VARCHAR(60), expiry_date DATETIME,
  from_bin_number VARCHAR(10), lot_number VARCHAR(10), movement_cost DOUBLE, movement_date DATETIME,
  movement_quantity DOUBLE, movement_reference VARCHAR(10), movement_source VARCHAR(10), nl_category VARCHAR(3),
  opening_balance DOUBLE, serial_number VARCHAR(20), spare VARCHAR(48), sub_contract_cost DOUBLE,
  to_bin_number VARCHAR(10), total_labour_cost DOUBLE, total_overhead_cos DOUBLE, transaction_type VARCHAR(4),
  user_id VARCHAR(8), val_only_adj_ind VARCHAR(1), PRIMARY KEY (warehouse, product, dated, sequence_no));
-- The queue's date-based sequence numbers tell upper from lower case, so the column compares bytes.
CREATE TABLE stquem (warehouse VARCHAR(2) NOT NULL, product VARCHAR(20) NOT NULL,
  sequence_number VARCHAR(6) COLLATE utf8mb4_bin NOT NULL, batch_number VARCHAR(10), best_before_date DATETIME,
  best_date_key VARCHAR(28), bin_number VARCHAR(10), concentration DOUBLE, conformity_ref VARCHAR(20),
  date_received DATETIME, expiry_date DATETIME, expiry_date_key VARCHAR(28), inspection_date DATETIME,
  inspector_code VARCHAR(4), labour_cost DOUBLE, lot_number VARCHAR(10), overhead_cost DOUBLE,
  passed_inspection VARCHAR(1), prod_code VARCHAR(20), quantity DOUBLE, quantity_free DOUBLE, sell_by_date DATETIME,
  sellby_date_key VARCHAR(28), serial_number VARCHAR(20), source_code VARCHAR(10), spare VARCHAR(6),
  sub_contract_cost DOUBLE, unit_cost DOUBLE, users_field_1 DOUBLE, users_field_2 DOUBLE, users_field_3 DOUBLE,
  users_text_field VARCHAR(10), PRIMARY KEY (warehouse, product, sequence_number));
CREATE TABLE stnlmovm (account VARCHAR(16), amount_posted DOUBLE, comments VARCHAR(60), movement_date DATETIME,
  post_flag VARCHAR(1), tranaction_ref VARCHAR(10));
CREATE TABLE stnlrefm (nl_category VARCHAR(3) NOT NULL PRIMARY KEY, st_badgoods_acc VARCHAR(16), po_recp_acc VARCHAR(16),
  op_returns_acc VARCHAR(16), st_adj_acc VARCHAR(16), st_balance_acc VARCHAR(16), st_desp_acc VARCHAR(16),
  st_goods_acc VARCHAR(16), st_issues_acc VARCHAR(16), st_prod_acc VARCHAR(16), st_returns_acc VARCHAR(16),
  dekit_acc VARCHAR(16), st_fin_acc VARCHAR(16), wo_issues_acc VARCHAR(16));
INSERT INTO sysdirm (system_key, key_value, description) VALUES
  ('STNLBSACC', '100-1000', 'Stock balance account'),
  ('STNLPORACC', '100-2100', 'Goods received not invoiced account'),
  ('STNLPPVACC', '100-5100', 'Purchase price variance account');

-- An order line's row stamp (a SQL Server rowversion) is never NULL; the receipt's line update
-- matches it. The demo order's line carries its expected cost (the price a receipt given none takes),
-- and its item is on order for what the line has outstanding, kept in bin A01 (a receipt's default).
ALTER TABLE podetm MODIFY rowstamp VARBINARY(8) NOT NULL DEFAULT 0x0000000000000001;
UPDATE podetm SET rowstamp = 0x0000000000000001, local_expect_cost = 2.5, foreign_exp_cost = 2.5, tran_exp_cost = 2.5,
  local_total_expect = 25, foreign_total_exp = 25 WHERE order_no = 'PO0001' AND order_line_no = '   1';
UPDATE stockm SET on_order_qty = 6, bin_number = 'A01' WHERE warehouse = '01' AND product = 'WIDGET';
