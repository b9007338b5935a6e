-- The records database's tables on SQLite, which stands in for the original database server; run once
-- on a new file. Column names equal the members of the DocuProCommon classes, so rows map onto them.
CREATE TABLE City (CityId INTEGER PRIMARY KEY, CityName);
CREATE TABLE Subdivision (SubdivisionId INTEGER PRIMARY KEY, CityId, SubdivisionName);
CREATE TABLE Survey (SurveyId INTEGER PRIMARY KEY, SurveyName);
CREATE TABLE MarriageState (StateId INTEGER PRIMARY KEY, StateAbbreviation, StateName);
CREATE TABLE MarriageRace (MarriageRaceId INTEGER PRIMARY KEY, RaceDescription);
CREATE TABLE MarriageEndReason (EndReasonId INTEGER PRIMARY KEY, EndReasonDescription);
CREATE TABLE MarriageFieldType (MarriageFieldTypeId INTEGER PRIMARY KEY, FieldName);
CREATE TABLE MarriageStateField (MarriageStateFieldId INTEGER PRIMARY KEY, MarriageState, MarriageFieldTypeId,
    Context, IsRequired DEFAULT 0);
CREATE TABLE MarriageLicense (MarriageLicenseId INTEGER PRIMARY KEY, MasterControlNumber);
CREATE TABLE ReceiptItemReturnTo (ReceiptItemReturnToId INTEGER PRIMARY KEY, ReceiptItemId, ReturnToName, Address,
    City, State, ZipCode);
CREATE TABLE FeeStructure (FeeStructureId INTEGER PRIMARY KEY, FeeStructureName);
CREATE TABLE FeeItem (FeeItemId INTEGER PRIMARY KEY, FeeStructureId, FeeItemName, FeeInputCode, Amount NUMERIC,
    IsActive DEFAULT 1);
CREATE TABLE FeeInput (FeeInputId INTEGER PRIMARY KEY, FeeInputCode, FeeInputName, CustomFieldId);
CREATE TABLE CustomField (CustomFieldId INTEGER PRIMARY KEY, CustomFieldName);
CREATE TABLE DepartmentInstrument (DepartmentInstrumentId INTEGER PRIMARY KEY, FeeStructureId);
CREATE TABLE PaymentType (PaymentTypeId INTEGER PRIMARY KEY, PaymentTypeName, IsCash DEFAULT 0, IsRefund DEFAULT 0,
    IsDefaultRefund DEFAULT 0, IsNonChargeDefault DEFAULT 0, IsReferenceRequired DEFAULT 0);
CREATE TABLE ReceiptAdjustmentType (ReceiptAdjustmentTypeId INTEGER PRIMARY KEY, AdjustmentTypeName, RevenueAccountId,
    PaymentTypeId);
CREATE TABLE RevenueAccount (AccountId INTEGER PRIMARY KEY, AccountName, AccountType DEFAULT 0, IsActive DEFAULT 1);
CREATE TABLE CashDrawer (CashDrawerId INTEGER PRIMARY KEY, CashDrawerName, IsActive DEFAULT 1);
CREATE TABLE ReceiptType (ReceiptTypeName TEXT PRIMARY KEY);
CREATE TABLE Receipt (ReceiptId INTEGER PRIMARY KEY, OriginalReceiptId, ReceiptAdjustmentTypeId, PaymentTypeId,
    CashDrawerId, Amount NUMERIC, ReceiptDate, Comment, UserId, Workstation, IsVoid DEFAULT 0,
    ReceiptType, VoidUserId, VoidReason);
CREATE TABLE ReceiptTransaction (TransactionId INTEGER PRIMARY KEY, ReceiptId, AccountId, Amount NUMERIC,
    IsVoid DEFAULT 0);
CREATE TABLE Options (OptionKey TEXT PRIMARY KEY, OptionValue);
CREATE TABLE UserPermission (UserId, PermissionKey, PRIMARY KEY (UserId, PermissionKey));

-- One row per DocuProCommon.Enums.MarriageStates member; StateId is the member's value.
INSERT INTO MarriageState VALUES (0, '', 'None'), (1, 'TX', 'Texas'), (2, 'OK', 'Oklahoma'), (3, 'LA', 'Louisiana'), (4, 'NM', 'New Mexico');
