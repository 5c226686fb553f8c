-- Budgets against actuals (100): the posting codes' columns its download reads (the current
-- period's opening balance and last year's movements, periods 01 to 18, as the budgets' amounts),
-- the demo company's actuals of the posted rent accrual (journal 00000100, period 02) and the
-- purchases' budget.
ALTER TABLE nlmastm ADD COLUMN open_per_bal DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme01 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme02 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme03 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme04 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme05 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme06 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme07 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme08 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme09 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme10 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme11 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme12 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme13 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme14 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme15 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme16 DOUBLE NOT NULL DEFAULT 0,
  ADD COLUMN prev_year_moveme17 DOUBLE NOT NULL DEFAULT 0, ADD COLUMN prev_year_moveme18 DOUBLE NOT NULL DEFAULT 0;
ALTER TABLE nlforcm ADD COLUMN base_amount18 DOUBLE, ADD COLUMN base_amount_for18 DOUBLE;

UPDATE nlmastm SET period_actual02 = 250 WHERE nominal_code = '100-5000';
UPDATE nlmastm SET period_actual02 = -250 WHERE nominal_code = '100-4000';
INSERT INTO nlforcm (budget_code, nominal_code, base_amount01, base_amount02, base_amount03) VALUES ('BUD1', '100-5000', 200, 200, 200);
