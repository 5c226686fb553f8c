-- The cash book's multi-company references (081 CBMultiCompanyAuditDAO): one row a reference that
-- batches of several companies were saved under, with the run's date, description and totals.
CREATE TABLE cbmcaudm (reference_id VARCHAR(10) NOT NULL PRIMARY KEY, dated DATETIME, description VARCHAR(60),
  credits DOUBLE, debits DOUBLE);
