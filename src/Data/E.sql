-- The envelopes database (Data/E.mdb): sqlite3 E.mdb < E.sql
CREATE TABLE Envelopes (Template TEXT, Metric INTEGER, DataOrder INTEGER, Te REAL, Tc REAL, EnvType TEXT);
CREATE TABLE EnvRestrictions (Template TEXT, Metric INTEGER, DataOrder INTEGER, Te REAL, Tc REAL, EnvType TEXT);
CREATE TABLE EnvRestrictionsNotes (Template TEXT, Metric INTEGER, Notes TEXT);

-- Each envelope is a polygon of evaporating and condensing temperatures in °F.
INSERT INTO Envelopes VALUES
  ('ZS-MT-404A', 0, 1, -10, 70, 'A'), ('ZS-MT-404A', 0, 2, 45, 70, 'A'), ('ZS-MT-404A', 0, 3, 45, 130, 'A'),
  ('ZS-MT-404A', 0, 4, 25, 145, 'A'), ('ZS-MT-404A', 0, 5, -10, 130, 'A'),
  ('ZS-LT-404A', 0, 1, -40, 60, 'A'), ('ZS-LT-404A', 0, 2, 10, 60, 'A'), ('ZS-LT-404A', 0, 3, 10, 130, 'A'),
  ('ZS-LT-404A', 0, 4, -20, 130, 'A'), ('ZS-LT-404A', 0, 5, -40, 110, 'A'),
  ('ZF-MV-407C', 0, 1, -10, 70, 'A'), ('ZF-MV-407C', 0, 2, 50, 70, 'A'), ('ZF-MV-407C', 0, 3, 50, 140, 'A'),
  ('ZF-MV-407C', 0, 4, 20, 150, 'A'), ('ZF-MV-407C', 0, 5, -10, 130, 'A'),
  ('HG_Z_410A', 0, 1, -20, 70, 'A'), ('HG_Z_410A', 0, 2, 55, 70, 'A'), ('HG_Z_410A', 0, 3, 55, 150, 'A'),
  ('HG_Z_410A', 0, 4, 10, 150, 'A'), ('HG_Z_410A', 0, 5, -20, 120, 'A'),
  ('ZT-TC-744', 0, 1, -10, 80, 'A'), ('ZT-TC-744', 0, 2, 40, 80, 'A'), ('ZT-TC-744', 0, 3, 40, 140, 'A'),
  ('ZT-TC-744', 0, 4, -10, 140, 'A'),
  ('ZO-LT-744', 0, 1, -50, -4, 'A'), ('ZO-LT-744', 0, 2, -4, -4, 'A'), ('ZO-LT-744', 0, 3, -4, 32, 'A'),
  ('ZO-LT-744', 0, 4, -50, 32, 'A');

INSERT INTO EnvRestrictions VALUES
  ('ZS-MT-404A', 0, 1, 30, 130, 'R'), ('ZS-MT-404A', 0, 2, 45, 130, 'R'), ('ZS-MT-404A', 0, 3, 45, 120, 'R');
INSERT INTO EnvRestrictionsNotes VALUES ('ZS-MT-404A', 0, 'Above 120 F condensing at high evaporating: limited running time');
