-- The tables that the library's classes query, each with the columns that their SQL names.
CREATE TABLE IF NOT EXISTS Property (ID int PRIMARY KEY, MultiBranch int, ImportDataToCopyTable int);
CREATE TABLE IF NOT EXISTS ProgramPropertyValue (ProgramTypeID int, PropertyID int, KeyID int, PropertyValue varchar(255));
CREATE TABLE IF NOT EXISTS PermissionItemName (PermissionItemID int, LangID int, PermissionItemName varchar(100));
CREATE TABLE IF NOT EXISTS TextParamCategory (TextParamCatID int PRIMARY KEY);
CREATE TABLE IF NOT EXISTS TextParam (TextParamID int PRIMARY KEY, TextParamCatID int, TextParamName varchar(100), TextParamOrder int);
CREATE TABLE IF NOT EXISTS TextParamValue (TextParamID int, LangID int, TextParamValue text);
CREATE TABLE IF NOT EXISTS Provinces (ProvinceID int, LangID int, ProvinceName varchar(100));
CREATE TABLE IF NOT EXISTS StaffRole (StaffRoleID int PRIMARY KEY, StaffRoleName varchar(100));
CREATE TABLE IF NOT EXISTS Document (DocumentID int PRIMARY KEY, DocumentTypeID int, ShopID int, DocumentYear int, DocumentMonth int, DocumentNumber int);
CREATE TABLE IF NOT EXISTS DocumentType (DocumentTypeID int, LangID int, ShopID int, ComputerID int, DocumentTypeName varchar(100), DocumentTypeHeader varchar(20), ShowOnSearch int);
CREATE TABLE IF NOT EXISTS DocumentTypeGroup (DocumentTypeGroupID int PRIMARY KEY, DocumentTypeGroupName varchar(100), Ordering int);
CREATE TABLE IF NOT EXISTS ProductLevel (ProductLevelID int PRIMARY KEY, ProductLevelCode varchar(50), ProductLevelName varchar(100), ProductLevelOrder int, IsShop int, IsInv int, MasterShop int, Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS StaffAccess (StaffRoleID int, ProductLevelID int);
CREATE TABLE IF NOT EXISTS StaffRoleAccessInventory (StaffRoleID int, ProductLevelID int);
CREATE TABLE IF NOT EXISTS CompanyProfile (CompanyID int PRIMARY KEY, CompanyName varchar(200));
CREATE TABLE IF NOT EXISTS UnitLarge (UnitLargeID int PRIMARY KEY, UnitLargeName varchar(100));
CREATE TABLE IF NOT EXISTS UnitSmall (UnitSmallID int PRIMARY KEY, UnitSmallName varchar(100));
CREATE TABLE IF NOT EXISTS UnitRatio (UnitID int PRIMARY KEY, UnitLargeID int, UnitSmallID int, UnitSmallRatio decimal(18,4), Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS MaterialDocumentTypeUnitSetting (MaterialID int, DocumentTypeID int, UnitSmallID int, SelectUnitLargeID int, IsDefault int);
CREATE TABLE IF NOT EXISTS MaterialLevel (MaterialLevelID int PRIMARY KEY, MaterialLevelCode varchar(50), Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS MaterialGroup (MaterialGroupID int PRIMARY KEY, MaterialLevelID int, MaterialGroupCode varchar(50), MaterialGroupName varchar(100), Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS ProductGroup (ProductGroupID int PRIMARY KEY, ProductLevelID int, ProductGroupCode varchar(50), ProductGroupName varchar(100), ProductGroupOrdering int, Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS ProductDept (ProductDeptID int PRIMARY KEY, ProductGroupID int, ProductDeptCode varchar(50), ProductDeptName varchar(100), ProductDeptOrdering int, Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS MemberGroup (MemberGroupID int PRIMARY KEY, MemberGroupName varchar(100), Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS MemberGroupProp (MemberGroupID int, MemberShopID int);
CREATE TABLE IF NOT EXISTS Members (MemberID int PRIMARY KEY, MemberGroupID int, MemberCode varchar(50), MemberFirstName varchar(100), MemberLastName varchar(100),
    MemberGender int, MemberAddress1 varchar(255), MemberAddress2 varchar(255), MemberCity varchar(100), MemberProvince int, MemberZipCode varchar(20),
    MemberTelephone varchar(50), MemberMobile varchar(50), MemberEmail varchar(100), MemberBirthDay datetime, InputDate datetime, MemberExpiration datetime,
    MemberFax varchar(50), MemberAdditional text, MemberIDNumber varchar(50), MemberIDIssueDate datetime, MemberIDExpiration datetime, MemberBlood varchar(5),
    Activated int, Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS UDDType (UDDTypeID int PRIMARY KEY, UDDTypeName varchar(100));
CREATE TABLE IF NOT EXISTS UserDefineData (UDDID int PRIMARY KEY, UDDTypeID int, UDDName varchar(100), MemberOrStaff int, Deleted int DEFAULT 0);
CREATE TABLE IF NOT EXISTS UserDefineOption (OptionID int, UDDID int, OptionName varchar(100));
CREATE TABLE IF NOT EXISTS UserDefineValue (UDDID int, MemberStaffID int, MemberOrStaff int, OptionID int, UDVText text, UDVValue decimal(18,4), UDVDate datetime);
CREATE TABLE IF NOT EXISTS MemberSearchColumn (StaffID int, UDDID int, Ordering int);
CREATE TABLE IF NOT EXISTS DummyTran (ReceiptID int, ShopID int, MemberDiscountID int, DocType int, ProductSetType int, TransactionStatusID int, SaleDate datetime,
    Amount decimal(18,4), SalePrice decimal(18,4));
