-- Demo rows of the exchange rates sheet (011): a currency type of two characters, as long as the
-- rate's Currency Type field is (CERateDTO.Type), so that a downloaded sheet can be saved back.
INSERT INTO cencurm (currency_base, currency_year, currency_code, currency_type, currency_desc, type_desc, frequency, decimal_places) VALUES
  ('GBP', '26', 'GBP', 'SP', 'Pound sterling', 'Spot', 'P', 2),
  ('GBP', '26', 'EUR', 'SP', 'Euro', 'Spot', 'P', 2),
  ('GBP', '26', 'USD', 'SP', 'US dollar', 'Spot', 'P', 2);
INSERT INTO ceratem (currency_base, currency_year, currency_code, currency_type, period, spot_date, exchange_rate) VALUES
  ('GBP', '26', 'EUR', 'SP', '03', '', 1.16);
