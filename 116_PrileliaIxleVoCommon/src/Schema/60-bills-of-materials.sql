-- The bills of materials (080): assembly headers (bmasshm), their component lines (bmassdm) and
-- special materials (bmmatm), with the columns the given SQL and mappers use, the system keys the
-- BOM jobs read and a small demo bill: 01 GADGET made of two 01 WIDGETs and a special material.
CREATE TABLE IF NOT EXISTS bmasshm (
  warehouse VARCHAR(2) NOT NULL, product_code VARCHAR(20) NOT NULL,
  alpha_code VARCHAR(10) NOT NULL DEFAULT '', batch_size DOUBLE NOT NULL DEFAULT 0,
  decimal_places VARCHAR(4) NOT NULL DEFAULT '', description VARCHAR(40) NOT NULL DEFAULT '',
  drawing_number VARCHAR(20) NOT NULL DEFAULT '',
  instructions1 VARCHAR(30) NOT NULL DEFAULT '', instructions2 VARCHAR(30) NOT NULL DEFAULT '',
  instructions3 VARCHAR(30) NOT NULL DEFAULT '', instructions4 VARCHAR(30) NOT NULL DEFAULT '',
  next_circuit_no INT NOT NULL DEFAULT 0, phantom_assembly VARCHAR(1) NOT NULL DEFAULT '',
  reject_percent DOUBLE NOT NULL DEFAULT 0, revision VARCHAR(4) NOT NULL DEFAULT '',
  revision_date DATETIME NULL, second_drawing_ref VARCHAR(20) NOT NULL DEFAULT '',
  second_revision VARCHAR(4) NOT NULL DEFAULT '', security_class VARCHAR(1) NOT NULL DEFAULT '',
  security_reference VARCHAR(10) NOT NULL DEFAULT '', spare VARCHAR(14) NOT NULL DEFAULT '',
  spare_1 DOUBLE NOT NULL DEFAULT 0, spare_2 DOUBLE NOT NULL DEFAULT 0,
  spare_3 DOUBLE NOT NULL DEFAULT 0, spare_4 DOUBLE NOT NULL DEFAULT 0,
  unit_description VARCHAR(10) NOT NULL DEFAULT '',
  PRIMARY KEY (warehouse, product_code)
);
CREATE TABLE IF NOT EXISTS bmassdm (
  assembly_warehouse VARCHAR(2) NOT NULL, product_code VARCHAR(20) NOT NULL,
  sequence_number VARCHAR(4) NOT NULL, bkflush_indicator VARCHAR(10) NOT NULL DEFAULT '',
  circuit_number INT NOT NULL DEFAULT 0, component_code VARCHAR(20) NOT NULL DEFAULT '',
  component_unit VARCHAR(10) NOT NULL DEFAULT '', component_whouse VARCHAR(2) NOT NULL DEFAULT '',
  decimal_places VARCHAR(1) NOT NULL DEFAULT '', description VARCHAR(40) NOT NULL DEFAULT '',
  drawing_number VARCHAR(20) NOT NULL DEFAULT '', expiry_date DATETIME NULL,
  issue_factor DOUBLE NOT NULL DEFAULT 0, issue_number VARCHAR(4) NOT NULL DEFAULT '',
  kind VARCHAR(1) NOT NULL DEFAULT '', percentage_bom DOUBLE NOT NULL DEFAULT 0,
  qty_percentage_bom DOUBLE NOT NULL DEFAULT 0, revision_number VARCHAR(1) NOT NULL DEFAULT '',
  route_sequence_no VARCHAR(1) NOT NULL DEFAULT '', scrap_percentage DOUBLE NOT NULL DEFAULT 0,
  spare VARCHAR(14) NOT NULL DEFAULT '', spare_1 DOUBLE NOT NULL DEFAULT 0,
  spare_2 DOUBLE NOT NULL DEFAULT 0, spare_3 DOUBLE NOT NULL DEFAULT 0,
  spare_4 DOUBLE NOT NULL DEFAULT 0, spare_5 DOUBLE NOT NULL DEFAULT 0,
  stage VARCHAR(4) NOT NULL DEFAULT '', unit_weight DOUBLE NOT NULL DEFAULT 0,
  usage_quantity DOUBLE NOT NULL DEFAULT 0,
  PRIMARY KEY (assembly_warehouse, product_code, sequence_number)
);
CREATE TABLE IF NOT EXISTS bmmatm (
  code VARCHAR(20) NOT NULL PRIMARY KEY, description VARCHAR(40) NOT NULL DEFAULT '',
  long_description VARCHAR(80) NOT NULL DEFAULT '', unit_description VARCHAR(10) NOT NULL DEFAULT '',
  analysis_group_a VARCHAR(10) NOT NULL DEFAULT '', analysis_group_b VARCHAR(10) NOT NULL DEFAULT '',
  analysis_group_c VARCHAR(10) NOT NULL DEFAULT '', unit_cost DOUBLE NOT NULL DEFAULT 0,
  temporary_material VARCHAR(1) NOT NULL DEFAULT '',
  extra_description1 VARCHAR(40) NOT NULL DEFAULT '', extra_description2 VARCHAR(40) NOT NULL DEFAULT '',
  extra_description3 VARCHAR(40) NOT NULL DEFAULT '', extra_description4 VARCHAR(40) NOT NULL DEFAULT '',
  labour_cost DOUBLE NOT NULL DEFAULT 0, overhead_cost DOUBLE NOT NULL DEFAULT 0,
  subcontract_cost DOUBLE NOT NULL DEFAULT 0, spare VARCHAR(20) NOT NULL DEFAULT ''
);

INSERT IGNORE INTO sysdirm (system_key, key_value, description) VALUES
  ('BMHEADDESC', 'SHORT', 'Bill descriptions from the short or LONG stock description'),
  ('BMASSREV', 'NO', 'Assembly revisions numbered automatically'),
  ('STQTYDEC', '0', 'Stock quantity decimal places');
INSERT IGNORE INTO bmmatm (code, description, long_description, unit_description, unit_cost) VALUES
  ('PAINT', 'Blue paint', 'Blue paint, one litre tin', 'LITRE', 4.5);
INSERT IGNORE INTO bmasshm (warehouse, product_code, alpha_code, description, revision, revision_date, next_circuit_no, unit_description) VALUES
  ('01', 'GADGET', 'GADGET', 'Gadget', '0001', '2026-03-01', 2, 'EACH');
INSERT IGNORE INTO bmassdm (assembly_warehouse, product_code, sequence_number, circuit_number, component_code, component_unit, component_whouse, description, kind, percentage_bom, usage_quantity) VALUES
  ('01', 'GADGET', '0001', 0, 'WIDGET', 'EACH', '01', 'Widget', 'P', 100, 2),
  ('01', 'GADGET', '0002', 1, 'PAINT', 'LITRE', '01', 'Blue paint', 'S', 100, 0.25);
