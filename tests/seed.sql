-- Test data for the lab result search; dates are relative to today.
DELETE FROM labparam; DELETE FROM usermenu; DELETE FROM customer; DELETE FROM insurance; DELETE FROM doctor;
DELETE FROM prodesc; DELETE FROM patient; DELETE FROM patinsurance; DELETE FROM billmast; DELETE FROM testresult;
INSERT INTO labparam VALUES ('H1', 7);
INSERT INTO usermenu VALUES ('H1', 'U1', 'LR', 'S', 'ALLOW_TO_VIEW_HIDDEN_RESU'), ('H1', 'U2', 'LR', 'S', 'ALLOW_TO_PRINT');
INSERT INTO customer VALUES ('C001', 'ACME TRADING'), ('C002', 'BETA FOODS');
INSERT INTO insurance VALUES ('I01', 'GULF CARE'), ('I02', 'NORTH SHIELD');
INSERT INTO doctor VALUES ('D01', 'JOHN D''SOUZA'), ('D02', 'ANNA LEE');
INSERT INTO prodesc VALUES ('P100', 'LIPID PROFILE'), ('T101', 'CHOLESTEROL'), ('T102', 'TRIGLYCERIDES'), ('T200', 'HAEMOGLOBIN');
INSERT INTO patient VALUES ('00000123', 'MARY O''NEIL', 'mary@example.com'), ('00000456', 'PETER BROWN', NULL),
  ('00000789', 'SARA KHAN', 'sara-at-example');
INSERT INTO patinsurance VALUES ('00000123', 'I01', 'POL5566'), ('00000456', 'I02', 'POL7788');
INSERT INTO billmast VALUES
  ('1001', 'LB0001', 'H1', NOW() - INTERVAL 1 DAY, '00000123', 'MARY O''NEIL', 'C001', 'D01'),
  ('1002', 'LB0002', 'H1', NOW() - INTERVAL 3 DAY, '00000456', 'PETER BROWN', 'C002', 'D02'),
  ('1003', 'LB0103', 'H1', NOW() - INTERVAL 20 DAY, '00000789', 'SARA KHAN', 'C001', 'D02'),
  ('1004', 'LB0004', 'H2', NOW() - INTERVAL 1 DAY, '00000123', 'MARY O''NEIL', 'C001', 'D01');
INSERT INTO testresult VALUES
  ('1001', 1, 'P100', 'T101', 'BIO', 'N', 'S9001', 'LAB1', 'Y', '180', 'mg/dL', NOW() - INTERVAL 1 DAY, NOW(), 'N'),
  ('1001', 2, 'P100', 'T102', 'BIO', 'N', 'S9001', 'LAB1', 'Y', '150', 'mg/dL', NOW() - INTERVAL 1 DAY, NOW(), 'N'),
  ('1001', 3, 'T200', 'T200', 'HEM', 'N', 'S9002', 'LAB1', 'Y', '13.5', 'g/dL', NOW() - INTERVAL 1 DAY, NOW(), 'Y'),
  ('1002', 1, 'T200', 'T200', 'HEM', 'N', 'S9100', 'LAB1', 'N', NULL, NULL, NOW() - INTERVAL 3 DAY, NULL, 'N'),
  ('1003', 1, 'T200', 'T200', 'HEM', 'N', 'S9200', 'LAB1', 'Y', '12.1', 'g/dL', NOW() - INTERVAL 20 DAY, NOW(), 'N'),
  ('1004', 1, 'T200', 'T200', 'HEM', 'N', 'S9300', 'LAB2', 'Y', '14.0', 'g/dL', NOW() - INTERVAL 1 DAY, NOW(), 'N');
