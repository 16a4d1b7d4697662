-- The ratings database (Data/P.mdb): sqlite3 P.mdb < P.sql
CREATE TABLE ProductType (Product_Type_ID TEXT, Product_Type_Description TEXT);
CREATE TABLE PublicationCode (Pub_code TEXT, Pub_Code_Description TEXT);
CREATE TABLE Application (ApplicationCode TEXT, ApplicationDescription TEXT, ApplicationAbbreviation TEXT, EvapTemp REAL, CondTemp REAL);
CREATE TABLE CompressorList (FC_RatingRefNo TEXT, FC_Model TEXT, FC_Refrigerant TEXT, FC_Frequency INTEGER, FC_CFH REAL, Unloader INTEGER,
  FC_PubCode TEXT, FC_Application TEXT, RLA1 REAL, HiLRA1 REAL, NominalVoltage TEXT, FC_Family TEXT, FC_ProductLine TEXT, FC_HP REAL,
  FC_MCC REAL, ZXModel INTEGER, FC_Tandem TEXT, FC_Unloader1 TEXT, FC_Unloader2 TEXT);
CREATE TABLE dbo_Rating (RT_RatingRefNo TEXT, RT_Model TEXT, RT_ApprVoltageCodes TEXT, RT_TestedVolts REAL, RT_Phase REAL, RT_Subcool REAL,
  RT_Superheat REAL, RT_ConstSuperHeat TEXT, RT_ReturnGasTemp REAL, RT_ConstRG TEXT, RT_MinCond REAL, RT_MaxCond REAL, RT_MinEvap REAL,
  RT_MaxEvap REAL, RT_Ambient REAL, RT_DemCool TEXT, RT_Booster TEXT, RT_TwoStg TEXT, RT_TwoStgwSC TEXT,
  RT_C0 REAL, RT_C1 REAL, RT_C2 REAL, RT_C3 REAL, RT_C4 REAL, RT_C5 REAL, RT_C6 REAL, RT_C7 REAL, RT_C8 REAL, RT_C9 REAL,
  RT_W0 REAL, RT_W1 REAL, RT_W2 REAL, RT_W3 REAL, RT_W4 REAL, RT_W5 REAL, RT_W6 REAL, RT_W7 REAL, RT_W8 REAL, RT_W9 REAL,
  RT_A0 REAL, RT_A1 REAL, RT_A2 REAL, RT_A3 REAL, RT_A4 REAL, RT_A5 REAL, RT_A6 REAL, RT_A7 REAL, RT_A8 REAL, RT_A9 REAL,
  RT_M0 REAL, RT_M1 REAL, RT_M2 REAL, RT_M3 REAL, RT_M4 REAL, RT_M5 REAL, RT_M6 REAL, RT_M7 REAL, RT_M8 REAL, RT_M9 REAL,
  RT_MidDew TEXT, RT_Accuracy REAL, RT_Template TEXT, RT_UseNewSITEquation INTEGER, RT_Application TEXT, RT_ProdType TEXT,
  RT_RoundingMethod INTEGER, RT_PubPerfNo TEXT, RT_RecordDate TEXT);
CREATE TABLE dbo_FlatCompressors (FC_RatingRefNo TEXT, FC_CuInPerRev REAL, FC_InitOilCharge REAL);
CREATE TABLE dbo_RatingVapor (RV_RatingRefNo TEXT, RV_C0 REAL, RV_C1 REAL, RV_C2 REAL, RV_C3 REAL, RV_C4 REAL, RV_C5 REAL, RV_C6 REAL,
  RV_C7 REAL, RV_C8 REAL, RV_C9 REAL, RV_I0 REAL, RV_I1 REAL, RV_I2 REAL, RV_I3 REAL, RV_I4 REAL, RV_I5 REAL, RV_I6 REAL, RV_I7 REAL,
  RV_I8 REAL, RV_I9 REAL, RV_EconBaseRRNo TEXT);

INSERT INTO ProductType VALUES ('Z', 'Scroll');
INSERT INTO PublicationCode VALUES ('P', 'Published');
INSERT INTO Application VALUES
  ('M1', 'Medium temperature', 'MT', 20, 120), ('L1', 'Low temperature', 'LT', -10, 110),
  ('MV', 'Medium temperature vapour injection', 'MV', 20, 120), ('HG', 'Heat pump', 'HP', 30, 120),
  ('TC', 'CO2 transcritical', 'TC', 20, 105), ('L2', 'CO2 subcritical low temperature', 'LT', -22, 14);

-- A standard model rated for two applications, a vapour-injection, a heat-pump and two CO2 models.
INSERT INTO CompressorList VALUES
  ('S1001', 'ZS21KAE-TFD', '404A', 60, 238, 0, 'P', 'M1', 6.4, 46, '460', 'ZS', 'Scroll', 3, 10, 0, 'N', '', ''),
  ('S1002', 'ZS21KAE-TFD', '404A', 60, 238, 0, 'P', 'L1', 6.4, 46, '460', 'ZS', 'Scroll', 3, 10, 0, 'N', '', ''),
  ('V2001', 'ZF18KVE-TFD', '407C', 60, 330, 0, 'P', 'MV', 9.6, 74, '460', 'ZF', 'Scroll', 6, 15, 0, 'N', '', ''),
  ('H3001', 'ZH38K4E-TFD', '410A', 60, 290, 0, 'P', 'HG', 6.8, 52, '460', 'ZH', 'Scroll', 3.5, 10.6, 0, 'N', '', ''),
  ('C4001', 'ZTI36KCE-TFD', '744', 60, 110, 0, 'P', 'TC', 12.4, 88, '460', 'ZT', 'Scroll', 7.5, 19.4, 0, 'N', '', ''),
  ('C4002', 'ZO34K3E-TFD', '744', 60, 80, 0, 'P', 'L2', 4.8, 40, '460', 'ZO', 'Scroll', 2.5, 7.5, 0, 'N', '', '');

INSERT INTO dbo_Rating VALUES
  ('S1001', 'ZS21KAE-TFD', 'TFD', 460, 3, 0, 20, 'N', 65, 'Y', 70, 145, -10, 45, 95, 'N', 'N', 'N', 'N',
   27600, 230, -120, 8, 0, 0, 0, 0, 0, 0,  -2000, 10, 40, 0, 0, 0, 0, 0, 0, 0,
   -2.954, 0.01477, 0.05908, 0, 0, 0, 0, 0, 0, 0,  228, 2.59, 0.67, 0.162, 0, 0, 0, 0, 0, 0,
   'D', 5, 'ZS-MT-404A', 0, 'M1', 'Z', 0, '1', '2020-01-01'),
  ('S1002', 'ZS21KAE-TFD', 'TFD', 460, 3, 0, 20, 'N', 65, 'Y', 60, 130, -40, 10, 95, 'N', 'N', 'N', 'N',
   23100, 330, -80, 0, 0, 0, 0, 0, 0, 0,  -650, 15, 30, 0, 0, 0, 0, 0, 0, 0,
   -0.96, 0.02216, 0.04431, 0, 0, 0, 0, 0, 0, 0,  284.1, 5.95, 0.14, 0, 0, 0, 0, 0, 0, 0,
   'D', 5, 'ZS-LT-404A', 0, 'L1', 'Z', 0, '1', '2020-01-01'),
  ('V2001', 'ZF18KVE-TFD', 'TFD', 460, 3, 0, 20, 'N', 65, 'Y', 70, 150, -10, 50, 95, 'N', 'N', 'N', 'N',
   38000, 1000, -150, 0, 0, 0, 0, 0, 0, 0,  -3200, 15, 70, 0, 0, 0, 0, 0, 0, 0,
   -4.727, 0.02216, 0.1034, 0, 0, 0, 0, 0, 0, 0,  230.8, 14, 1.11, 0, 0, 0, 0, 0, 0, 0,
   'D', 5, 'ZF-MV-407C', 1, 'MV', 'Z', 0, '1', '2020-01-01'),
  ('H3001', 'ZH38K4E-TFD', 'TFD', 460, 3, 0, 20, 'N', 65, 'Y', 70, 150, -20, 55, 95, 'N', 'N', 'N', 'N',
   28000, 700, -100, 0, 0, 0, 0, 0, 0, 0,  -2600, 10, 45, 0, 0, 0, 0, 0, 0, 0,
   -3.84, 0.01477, 0.06647, 0, 0, 0, 0, 0, 0, 0,  115, 9.35, 1.55, 0, 0, 0, 0, 0, 0, 0,
   'D', 5, '', 0, 'HG', 'Z', 0, '1', '2020-01-01'),
  ('C4001', 'ZTI36KCE-TFD', 'TFD', 460, 3, 0, 20, 'N', 45, 'Y', 80, 140, -10, 40, 95, 'N', 'N', 'N', 'N',
   0, 0, 0, 0, 0, 0, 0, 0, 0, 0,  -4950, 20, 100, 0, 0, 0, 0, 0, 0, 0,
   -7.312, 0.02954, 0.1477, 0, 0, 0, 0, 0, 0, 0,  436.5, 12, -1, 0, 0, 0, 0, 0, 0, 0,
   'D', 5, 'ZT-TC-744', 0, 'TC', 'Z', 0, '1', '2020-01-01'),
  ('C4002', 'ZO34K3E-TFD', 'TFD', 460, 3, 0, 20, 'N', 0, 'Y', -4, 32, -50, -4, 95, 'N', 'N', 'N', 'N',
   0, 0, 0, 0, 0, 0, 0, 0, 0, 0,  1300, 15, 40, 0, 0, 0, 0, 0, 0, 0,
   1.92, 0.02216, 0.05908, 0, 0, 0, 0, 0, 0, 0,  408, 6, -0.5, 0, 0, 0, 0, 0, 0, 0,
   'D', 5, 'ZO-LT-744', 0, 'L2', 'Z', 0, '1', '2020-01-01');

INSERT INTO dbo_FlatCompressors VALUES ('S1001', 3.48, 38), ('S1002', 3.48, 38), ('V2001', 4.82, 42), ('H3001', 4.23, 42),
  ('C4001', 1.6, 34), ('C4002', 1.17, 30);

-- Its vapour coefficients give the saturated economizer temperature; the injection ones are unset.
INSERT INTO dbo_RatingVapor VALUES ('V2001', -8, 0.5, 0.4, 0, 0, 0, 0, 0, 0, 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);
