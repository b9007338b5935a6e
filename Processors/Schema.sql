-- The records database's tables; run once on a new SQLite file. Column names equal the members of
-- the DocuProCommon classes, so that rows map onto them.
CREATE TABLE City (CityId INTEGER PRIMARY KEY, CityName TEXT);
CREATE TABLE Subdivision (SubdivisionId INTEGER PRIMARY KEY, CityId INTEGER, SubdivisionName TEXT);
CREATE TABLE Survey (SurveyId INTEGER PRIMARY KEY, SurveyName TEXT);
CREATE TABLE MarriageState (StateId INTEGER PRIMARY KEY, StateAbbreviation TEXT, StateName TEXT);
CREATE TABLE MarriageRace (MarriageRaceId INTEGER PRIMARY KEY, RaceDescription TEXT);
CREATE TABLE MarriageEndReason (EndReasonId INTEGER PRIMARY KEY, EndReasonDescription TEXT);
CREATE TABLE MarriageFieldType (MarriageFieldTypeId INTEGER PRIMARY KEY, FieldName TEXT);
CREATE TABLE MarriageStateField (MarriageStateFieldId INTEGER PRIMARY KEY, MarriageState INTEGER, MarriageFieldTypeId INTEGER,
    Context INTEGER, IsRequired INTEGER DEFAULT 0);
CREATE TABLE MarriageLicense (MarriageLicenseId INTEGER PRIMARY KEY, MasterControlNumber TEXT);
CREATE TABLE ReceiptItemReturnTo (ReceiptItemReturnToId INTEGER PRIMARY KEY, ReceiptItemId INTEGER, ReturnToName TEXT, Address TEXT,
    City TEXT, State TEXT, ZipCode TEXT);
CREATE TABLE FeeStructure (FeeStructureId INTEGER PRIMARY KEY, FeeStructureName TEXT);
CREATE TABLE FeeItem (FeeItemId INTEGER PRIMARY KEY, FeeStructureId INTEGER, FeeItemName TEXT, FeeInputCode TEXT, Amount NUMERIC,
    IsActive INTEGER DEFAULT 1);
CREATE TABLE FeeInput (FeeInputId INTEGER PRIMARY KEY, FeeInputCode TEXT, FeeInputName TEXT, CustomFieldId INTEGER);
CREATE TABLE CustomField (CustomFieldId INTEGER PRIMARY KEY, CustomFieldName TEXT);
CREATE TABLE DepartmentInstrument (DepartmentInstrumentId INTEGER PRIMARY KEY, FeeStructureId INTEGER);
CREATE TABLE PaymentType (PaymentTypeId INTEGER PRIMARY KEY, PaymentTypeName TEXT, IsCash INTEGER DEFAULT 0, IsRefund INTEGER DEFAULT 0,
    IsDefaultRefund INTEGER DEFAULT 0, IsNonChargeDefault INTEGER DEFAULT 0, IsReferenceRequired INTEGER DEFAULT 0);
CREATE TABLE ReceiptAdjustmentType (ReceiptAdjustmentTypeId INTEGER PRIMARY KEY, AdjustmentTypeName TEXT, RevenueAccountId INTEGER,
    PaymentTypeId INTEGER);
CREATE TABLE RevenueAccount (AccountId INTEGER PRIMARY KEY, AccountName TEXT, AccountType INTEGER DEFAULT 0, IsActive INTEGER DEFAULT 1);
CREATE TABLE CashDrawer (CashDrawerId INTEGER PRIMARY KEY, CashDrawerName TEXT, IsActive INTEGER DEFAULT 1);
CREATE TABLE ReceiptType (ReceiptTypeName TEXT PRIMARY KEY);
CREATE TABLE Receipt (ReceiptId INTEGER PRIMARY KEY, OriginalReceiptId INTEGER, ReceiptAdjustmentTypeId INTEGER, PaymentTypeId INTEGER,
    CashDrawerId INTEGER, Amount NUMERIC, ReceiptDate TEXT, Comment TEXT, UserId INTEGER, Workstation TEXT, IsVoid INTEGER DEFAULT 0,
    ReceiptType TEXT, VoidUserId INTEGER, VoidReason TEXT);
CREATE TABLE ReceiptTransaction (TransactionId INTEGER PRIMARY KEY, ReceiptId INTEGER, AccountId INTEGER, Amount NUMERIC,
    IsVoid INTEGER DEFAULT 0);
CREATE TABLE Options (OptionKey TEXT PRIMARY KEY, OptionValue TEXT);
CREATE TABLE UserPermission (UserId INTEGER, PermissionKey TEXT, PRIMARY KEY (UserId, PermissionKey));

-- One row per DocuProCommon.Enums.MarriageStates member; StateId is the member's value.
INSERT INTO MarriageState VALUES (0, '', 'None'), (1, 'TX', 'Texas'), (2, 'OK', 'Oklahoma'), (3, 'LA', 'Louisiana'), (4, 'NM', 'New Mexico');
