-- The reference tables EvroRix reads from the cost tool's caches ("CatalogCache" and "Cache", one SQLite
-- file each under <AppData>/TruePlanning_16_4/<name>/<name>), in their plainest working form: the columns
-- the program reads and a few rows to work with. Both files are made from this one script.
CREATE TABLE Catalogs (CatalogId TEXT, Name TEXT, ShortName TEXT, GUID TEXT, Version INT, Status INT, Author TEXT,
  FamilyGUID TEXT, FamilyName TEXT, FamilyShortName TEXT, CreationDate TEXT, VisibleByDefault INT, IsLicensed INT,
  CheckSum INT, DisplayName TEXT, DisplayFamilyName TEXT);
INSERT INTO Catalogs VALUES ('C1', 'Hardware', 'HW', 'C1', 1, 1, 'EvroRix', 'F1', 'Hardware', 'HW', '2020-01-01', 1, 1, 0, 'Hardware', 'Hardware');

CREATE TABLE CostObjectDefinitions (CostObjectDefinitionId TEXT, CatalogId TEXT, IsFolder INT, Name TEXT, Type TEXT,
  Version INT, FamilyName TEXT, Author TEXT, CreationDate TEXT, Status INT, Expiration TEXT, LargeIcon TEXT, SmallIcon TEXT,
  FamilyShortName TEXT, ShortName TEXT, WrapperLink TEXT, IsParent INT, IsBeta INT);
INSERT INTO CostObjectDefinitions VALUES ('D1', 'C1', 0, 'Hardware Component', 'Hardware', 1, 'Hardware', 'EvroRix', '2020-01-01', 1, '', '', '', 'HW', 'HWC', '', 0, 0);

CREATE TABLE CostObjectInputDefinitions (CostObjectInputDefinitionId TEXT, CostObjectDefinitionId TEXT, Name TEXT,
  IsVisible INT, DisplayName TEXT, ShortName TEXT, Type INT, DefaultValue TEXT, Description TEXT, RiskInput INT,
  RiskInverse INT, IsTemporal INT, Yearly INT, MaxValue REAL, MinValue REAL, Decimals INT, RiskOptimistic REAL,
  RiskPessimistic REAL, RiskCalcType INT, SpreadType INT, Units TEXT, IsSeparator INT, AllowZero INT, IsGlobal INT,
  DisplayOrder INT, SupportRange INT, SelectionListId TEXT, AutoCalculated INT);
INSERT INTO CostObjectInputDefinitions VALUES ('I1', 'D1', 'Weight', 1, 'Weight', 'Weight', 5, '0', 'Weight of the component', 1,
  0, 0, 0, 100000, 0, 2, 0.9, 1.2, 0, 0, 'lbs', 0, 0, 0, 1, 1, '', 0);

CREATE TABLE DataItemSelections (DISelectionId TEXT, DataItemDefinitionId TEXT, ShortName TEXT, SelectionValue TEXT,
  InvokeGenerator INT, DefaultSel INT, Visible INT, Name TEXT, DisplayName TEXT, HtmlName TEXT, Description TEXT,
  DisplayDescription TEXT, CatalogId TEXT, SelectionListId TEXT, SelectionListName TEXT);

CREATE TABLE CostObjectOutputDefinitions (CostObjectOutputDefinitionId TEXT, CostObjectDefinitionId TEXT, DisplayOrder INT,
  IsTemporal INT, IsVector INT, Type INT, IsSeparator INT, ShortName TEXT, Units TEXT, Decimals INT, DefaultValue TEXT,
  SpreadType INT, Yearly INT, Name TEXT, Description TEXT, IsVisible INT, DisplayName TEXT, DisplayDescription TEXT,
  SelectionListId TEXT);
INSERT INTO CostObjectOutputDefinitions VALUES ('O1', 'D1', 1, 0, 0, 6, 0, 'Cost', '', 2, '0', 0, 0, 'Estimated Cost',
  'Estimated cost', 1, 'Estimated Cost', 'Estimated cost', '');

-- IntrinsicType: 3 Long, 5 Double, 7 Date, 8 String.
CREATE TABLE DataTypes (ValueType INT, IntrinsicType INT, IsRate INT, Numerator INT, Denominator INT, IsCurrency INT,
  IsSelectable INT, NeedsConversion INT, VisibleInAnalyst INT, VisibleInPlannerOptions INT, VisibleAttribute INT,
  IsCustomizable INT, ShortName TEXT, DisplayName TEXT);
INSERT INTO DataTypes VALUES (1, 5, 0, 1, NULL, 0, 1, 0, 1, 1, 1, 0, 'Number', 'Number');
INSERT INTO DataTypes VALUES (2, 8, 0, 2, NULL, 0, 1, 0, 1, 1, 1, 0, 'Text', 'Text');
INSERT INTO DataTypes VALUES (3, 7, 0, 3, NULL, 0, 1, 0, 1, 1, 1, 0, 'Date', 'Date');
INSERT INTO DataTypes VALUES (4, 5, 0, 4, NULL, 0, 1, 1, 1, 1, 1, 0, 'Mass', 'Mass');
INSERT INTO DataTypes VALUES (6, 5, 0, 6, NULL, 1, 1, 1, 1, 1, 1, 0, 'Currency', 'Currency');

-- CVFactor: the factor that turns one DataUnit into the default unit of its Type.
CREATE TABLE DataUnitConversions (Type INT, OrderNum INT, IsDefault INT, DataUnit TEXT, DisplayDataUnit TEXT,
  CVFactor REAL, ConvertFromShown TEXT, Measurement TEXT, SoftwareLanguageId INT);
INSERT INTO DataUnitConversions VALUES (4, 1, 1, 'lbs', 'lbs', 1, 'lbs', 'Mass', 0);
INSERT INTO DataUnitConversions VALUES (4, 2, 0, 'kg', 'kg', 2.20462262, 'kg', 'Mass', 0);
INSERT INTO DataUnitConversions VALUES (4, 3, 0, 'tons', 'tons', 2000, 'tons', 'Mass', 0);
-- A currency's units are the countries' currency symbols; its row only marks the type as one with units.
INSERT INTO DataUnitConversions VALUES (6, 1, 1, '$', '$', 1, '$', 'Currency', 0);

CREATE TABLE Countries (CountryId INT, CountryName TEXT, CountryDisplayName TEXT, CountryCode TEXT, CurrencyCode TEXT,
  CurrencyName TEXT, CurrencySymbol TEXT, MSCode INT);
INSERT INTO Countries VALUES (1, 'United States', 'United States', 'USA', 'USD', 'US Dollar', '$', 1033);
INSERT INTO Countries VALUES (2, 'United Kingdom', 'United Kingdom', 'GBR', 'GBP', 'Pound Sterling', '£', 2057);

CREATE TABLE SoftwareLanguages (SoftwareLanguageId INT, Name TEXT, EnglishName TEXT, DisplayName TEXT, QLevelFunction REAL,
  MaturityYear INT, LanguageFunction_Design REAL, LanguageFunction_Code REAL, LanguageFunction_Test REAL,
  LanguageFunction_DataBaseCap REAL, LanguageFunction_MenuGen REAL, LanguageFunction_ScreenGen REAL, LanguageFunction_SQL REAL,
  LanguageFunction_ReportGen REAL, LanguageFunction_ClassLib REAL, LanguageFunction_GraphicCap REAL,
  LanguageFunction_OtherGen REAL, FPAdjustment_Design REAL, FPAdjustment_Code REAL, FPAdjustment_Test REAL,
  CosmicFPAdjustment_Design REAL, CosmicFPAdjustment_Code REAL, CosmicFPAdjustment_Test REAL);

CREATE TABLE GlobalCVFactors (CountryId INT, EconomicYear INT, CVFactor REAL);
INSERT INTO GlobalCVFactors VALUES (1, 2020, 1.0);
INSERT INTO GlobalCVFactors VALUES (2, 2020, 1.0);

-- Units of the country's currency per US dollar.
CREATE TABLE GlobalExchangeRates (CountryId INT, EconomicYear INT, ExchangeRate REAL);
INSERT INTO GlobalExchangeRates VALUES (1, 2020, 1.0);
INSERT INTO GlobalExchangeRates VALUES (2, 2020, 0.78);
INSERT INTO GlobalExchangeRates VALUES (2, 2022, 0.81);

-- One column per year (YearNNNN): the escalation index of that year.
CREATE TABLE GlobalEscalations (EscalationId TEXT, Name TEXT, EnglishName TEXT, CountryId INT, EconomicYear INT, UseAsDefault INT,
  ReadOnly INT, FiscalStart INT, Source TEXT, Year2018 REAL, Year2019 REAL, Year2020 REAL, Year2021 REAL, Year2022 REAL);
INSERT INTO GlobalEscalations VALUES ('8d7c4f0e-3f0b-4a59-9a53-0c1f8a7e4c01', 'US Escalation', 'US Escalation', 1, 2020, 1, 1, 10, 'EvroRix',
  0.95, 0.975, 1.0, 1.04, 1.1);
INSERT INTO GlobalEscalations VALUES ('8d7c4f0e-3f0b-4a59-9a53-0c1f8a7e4c02', 'UK Escalation', 'UK Escalation', 2, 2020, 1, 1, 4, 'EvroRix',
  0.96, 0.98, 1.0, 1.03, 1.12);
