-- VehicleStats database: tables, views, reference rows and the stored procedures the program calls.
-- Run once on a fresh database named VehicleStats (the program uses three-part names [VehicleStats].[dbo].[...]).
-- The three procedures created by ThingsToBeAddedModule.vb are installed by the program itself.
SET NOCOUNT ON;
GO

-- DailyTax: column order is that of CreateNewVehiclesDT (SqlBulkCopy maps by position).
CREATE TABLE dbo.DailyTax (
    [Κωδικός Περιοχής] int NULL,
    [Κωδικός Οχήματος] nvarchar(10) NULL,
    [Κωδικός Εργοστασίου] nvarchar(10) NULL,
    [Κωδικός Τύπου] nvarchar(50) NULL,
    Make nvarchar(150) NULL,
    Model nvarchar(150) NULL,
    [Range] nvarchar(150) NULL,
    [Απόσταση αξόνων 1-2] nvarchar(20) NULL,
    [Κυλινδρισμός] nvarchar(20) NULL,
    [Μεικτό Βάρος] int NULL,
    [Αριθμός Επιβατών] nvarchar(20) NULL,
    [Κωδικός Καυσίμου] nvarchar(10) NULL,
    [Εκπομπές CO2] nvarchar(20) NULL,
    [V9 Περιβαλλοντική Οδηγία] nvarchar(50) NULL,
    [Κωδικός Εταιρείας] nvarchar(10) NULL,
    [Πόρτες] nvarchar(10) NULL,
    [Ημερομηνία Ταξινόμησης] date NOT NULL,
    [Πλήθος Ταξινομήσεων] int NOT NULL,
    ImportedFromFile nvarchar(260) NOT NULL,
    Deactivated bit NOT NULL CONSTRAINT DF_DailyTax_Deactivated DEFAULT (0),
    DeactivatedAt datetime NULL,
    IDFromAllRev int NULL,
    UpdatedFromAllRevCode int NULL,
    UpdatedFromAllRevDate datetime NULL,
    [OriginalΚωδικόςΟχήματος] nvarchar(10) NULL,
    OriginalMake nvarchar(150) NULL,
    OriginalModel nvarchar(150) NULL,
    OriginalRange nvarchar(150) NULL,
    [OriginalΚωδικόςΚαυσίμου] nvarchar(10) NULL,
    UniqueID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_DailyTax PRIMARY KEY
);
CREATE INDEX IX_DailyTax_Date ON dbo.DailyTax ([Ημερομηνία Ταξινόμησης]);
CREATE INDEX IX_DailyTax_File ON dbo.DailyTax (ImportedFromFile);
CREATE INDEX IX_DailyTax_IDFromAllRev ON dbo.DailyTax (IDFromAllRev);

-- Allrev: ID is given by InsertDataFromDailyTaxToAllRevsSP (MAX(ID)+1), so it is not an identity.
CREATE TABLE dbo.Allrev (
    ID int NOT NULL CONSTRAINT PK_Allrev PRIMARY KEY,
    COUNTRY nvarchar(50) NULL,
    FACTORY nvarchar(100) NULL,
    CODE nvarchar(50) NULL,
    [TYPE] nvarchar(5) NULL,
    [TYPE FOR REPORTING] nvarchar(5) NULL,
    MAKE nvarchar(100) NULL,
    MODEL nvarchar(100) NULL,
    [RANGE] nvarchar(100) NULL,
    CC int NULL,
    GVW int NULL,
    SEATS int NULL,
    DOORS int NULL,
    FUEL nvarchar(50) NULL,
    [4X4] nvarchar(100) NULL,
    [NEW USED] nvarchar(50) NULL,
    [Special Category] nvarchar(50) NULL,
    PreviousMake nvarchar(100) NULL,
    PreviousModel nvarchar(100) NULL,
    PreviousRange nvarchar(100) NULL,
    DateUpdateMakeModelRange datetime NULL,
    UserUpdateMakeModelRange nvarchar(100) NULL
);

CREATE TABLE dbo.CarCodes (
    CarCode nvarchar(5) NOT NULL CONSTRAINT PK_CarCodes PRIMARY KEY,
    TypeRaw nvarchar(100) NULL,
    WebCode nvarchar(10) NULL,
    NeedToBeCorrelated bit NOT NULL,
    CanUserAlterTheCode bit NOT NULL,
    TypeAbbrev nvarchar(10) NULL,
    [Type for Reporting] nvarchar(5) NULL,
    GroupingForExporting nvarchar(1) NULL,
    TenderRelated bit NOT NULL
);

CREATE TABLE dbo.FuelCodes (
    FuelCode nvarchar(3) NOT NULL CONSTRAINT PK_FuelCodes PRIMARY KEY,
    GreekFuelName nvarchar(100) NOT NULL,
    CanUserAlterTheCode bit NOT NULL,
    IsRelatedToKWat bit NOT NULL
);

CREATE TABLE dbo.FuelAlteringRules (
    ID int NOT NULL CONSTRAINT PK_FuelAlteringRules PRIMARY KEY,
    KodikosOximatos nvarchar(5) NOT NULL,
    WebTypeOfFuel nvarchar(250) NULL,
    WebCategoryOfCharging nvarchar(250) NULL,
    SeekingStringFromWebCategoryOfCharging nvarchar(50) NULL,
    HowManyCharactersFromImportedCategoryCharging int NULL,
    ImportedFuelCode nvarchar(10) NULL,
    SettingFuelCode nvarchar(10) NULL
);

CREATE TABLE dbo.ModelAlteringRulesBasedOnFuel (
    ID int NOT NULL CONSTRAINT PK_ModelAlteringRulesBasedOnFuel PRIMARY KEY,
    KodikosOximatos nvarchar(5) NULL,
    WebCategoryOfCharging nvarchar(250) NULL,
    ImportedFuelCode nvarchar(10) NULL,
    AppendToModel nvarchar(50) NULL,
    Notes nchar(100) NULL,
    AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake int NULL
);

-- Seeking* columns hold two packed flags: 2 = value (ticked), 1 = enabled.
CREATE TABLE dbo.DailyTaxEditableFields (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_DailyTaxEditableFields PRIMARY KEY,
    ColumnNameInTable nvarchar(100) NOT NULL,
    CanBeEdited bit NOT NULL,
    SeekingCarTypeCode tinyint NOT NULL,
    SeekingMinistryWord tinyint NOT NULL,
    SeekingFactoryCode tinyint NOT NULL,
    SeekingFuelCode tinyint NOT NULL,
    SeekingMakeCode tinyint NOT NULL,
    SeekingModelCode tinyint NOT NULL,
    SeekingRangeCode tinyint NOT NULL,
    ForManualSelectionOnlyFirstXCharacters int NULL,
    SeekingInSegmentTable bit NULL,
    PreloadDistinctDataTable bit NULL
);

CREATE TABLE dbo.SeekingStringsFromwebtao (
    ID int NOT NULL CONSTRAINT PK_SeekingStringsFromwebtao PRIMARY KEY,
    SeekingString nvarchar(250) NOT NULL
);

CREATE TABLE dbo.UpdatedFromAllRevCodes (
    UpdatedFromAllRevCode int NOT NULL CONSTRAINT PK_UpdatedFromAllRevCodes PRIMARY KEY,
    Description nvarchar(200) NOT NULL,
    UserUpdatedData bit NOT NULL,
    DuringImportingNewData bit NOT NULL,
    [Κωδικός Οχήματος is altered by CarCode] bit NOT NULL,
    ChangesFromAllRevImportedToDailyTax bit NOT NULL
);

CREATE TABLE dbo.VacationTable (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_VacationTable PRIMARY KEY,
    VacationDate date NOT NULL,
    Notes nvarchar(250) NULL,
    Active bit NOT NULL,
    DeactivatedDate datetime NULL,
    UserDeactivated nvarchar(100) NULL,
    ImportedDate datetime NULL,
    UserImported nvarchar(100) NULL
);

CREATE TABLE dbo.TenderTable (
    TenderID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_TenderTable PRIMARY KEY,
    [Κωδικός Περιοχής] int NULL,
    [Κωδικός Οχήματος] nvarchar(10) NULL,
    [Κωδικός Εργοστασίου] int NULL,
    [Κωδικός Τύπου] int NULL,
    Make nvarchar(100) NULL,
    Model nvarchar(100) NULL,
    [Range] nvarchar(100) NULL,
    [Κυλινδρισμός] int NULL,
    [Μεικτό Βάρος] int NULL,
    [Αριθμός Επιβατών] int NULL,
    [Κωδικός Καυσίμου] int NULL,
    [Κωδικός Εταιρείας] nvarchar(10) NULL,
    [Πόρτες] int NULL,
    [Εκπομπές CO2] int NULL,
    [Πλήθος Ταξινομήσεων] int NULL,
    [Ημερομηνία Ταξινόμησης] date NULL,
    DateRegistered date NULL,
    Active bit NOT NULL,
    DeactivatedAt datetime NULL
);

CREATE TABLE dbo.TenderRules (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_TenderRules PRIMARY KEY,
    CARCODE nvarchar(5) NOT NULL,
    Active bit NOT NULL,
    DefaultGrossWeight int NULL,
    DefaultPassengerCount int NULL,
    DefaultCo2 int NULL
);

CREATE TABLE dbo.CompanyIndividualTable (
    OwnerCode nvarchar(10) NOT NULL CONSTRAINT PK_CompanyIndividualTable PRIMARY KEY,
    OwnerName nvarchar(20) NOT NULL
);

-- [ΠΕΡΙΟΧΗ]: Greek region (chart columns); Region: the column name used by the territory PDF reports.
CREATE TABLE dbo.LocationCodes (
    AreaCode int NOT NULL CONSTRAINT PK_LocationCodes PRIMARY KEY,
    [ΠΕΡΙΟΧΗ] nvarchar(50) NOT NULL,
    Region nvarchar(20) NOT NULL
);

CREATE TABLE dbo.SegmentTable (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_SegmentTable PRIMARY KEY,
    Make nvarchar(100) NOT NULL,
    Model nvarchar(100) NULL,
    [Range] nvarchar(100) NOT NULL,
    Segment nvarchar(50) NULL
);

CREATE TABLE dbo.ConfigTable (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_ConfigTable PRIMARY KEY,
    WebAddress nvarchar(400) NOT NULL,
    ExportPDFDirectory nvarchar(400) NOT NULL
);

CREATE TABLE dbo.LoggingCommandsAndActions (
    ID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_LoggingCommandsAndActions PRIMARY KEY,
    LoggingMachineName nvarchar(100) NULL,
    LoggingHostName nvarchar(100) NULL,
    LoggingDate datetime NOT NULL,
    LoggingReferenceCode nvarchar(100) NULL,
    LoggingText nvarchar(max) NULL
);

CREATE TABLE dbo.AdminRights (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_AdminRights PRIMARY KEY,
    PCName nvarchar(100) NOT NULL,
    FullAccess bit NOT NULL
);

-- Ministry file header (FieldName) -> reformatted column (FormattedField), in file order.
CREATE TABLE dbo.RegistrationsRelations (
    FieldOrder int NOT NULL CONSTRAINT PK_RegistrationsRelations PRIMARY KEY,
    FieldName nvarchar(200) NOT NULL CONSTRAINT UQ_RegistrationsRelations_FieldName UNIQUE,
    FormattedField nvarchar(100) NOT NULL
);

CREATE TABLE dbo.CarRulesCriteriaNamings (
    ID int NOT NULL CONSTRAINT PK_CarRulesCriteriaNamings PRIMARY KEY,
    CriteriaSelection nvarchar(250) NOT NULL,
    Available bit NOT NULL
);

-- CarCodeCriteria is the code CreateRulesForm stores for the criterion picked in its list (0, 1, 2).
CREATE TABLE dbo.CarRulesCriteriaCodes (
    CarCodeCriteria tinyint NOT NULL CONSTRAINT PK_CarRulesCriteriaCodes PRIMARY KEY,
    SearchingDefinition nvarchar(100) NOT NULL,
    SearchingCommand nvarchar(20) NOT NULL
);

CREATE TABLE dbo.CarRulesAdditionsCharactersCodes (
    CharacterAdditionCode int NOT NULL CONSTRAINT PK_CarRulesAdditionsCharactersCodes PRIMARY KEY,
    Notes nvarchar(100) NOT NULL,
    OutputCharacter nvarchar(5) NOT NULL
);

CREATE TABLE dbo.CarRulesTable (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_CarRulesTable PRIMARY KEY,
    CarCode nvarchar(10) NOT NULL,
    FactoryCode nvarchar(10) NULL,
    InitialMake nvarchar(150) NOT NULL,
    InitialModel nvarchar(150) NULL,
    SetMake nvarchar(150) NULL,
    SetModel nvarchar(150) NULL,
    SetRange nvarchar(150) NULL,
    AlteringMake bit NOT NULL,
    AdditionsToMake nvarchar(100) NULL,
    JoinCharacterToMakeCode int NULL,
    AlteringModel bit NOT NULL,
    AdditionsToModel nvarchar(100) NULL,
    JoinCharacterToModelCode int NULL,
    AlteringRange bit NOT NULL,
    AdditionsToRange nvarchar(100) NULL,
    JoinCharacterToRangeCode int NULL,
    Active bit NOT NULL CONSTRAINT DF_CarRulesTable_Active DEFAULT (1),
    CreatedAt datetime NOT NULL CONSTRAINT DF_CarRulesTable_CreatedAt DEFAULT (GETDATE()),
    DeactivatedAt datetime NULL
);

-- One row per criterion of a rule (CriteriaOrder 1 = A, 2 = B).
CREATE TABLE dbo.CarRulesCriteriaTable (
    ID int IDENTITY(1,1) NOT NULL CONSTRAINT PK_CarRulesCriteriaTable PRIMARY KEY,
    CarRuleID int NOT NULL CONSTRAINT FK_CarRulesCriteriaTable_CarRulesTable REFERENCES dbo.CarRulesTable (ID),
    CriteriaOrder tinyint NOT NULL,
    CriteriaWebSeakString nvarchar(250) NOT NULL,
    CriteriaWebRetrieveString nvarchar(250) NOT NULL,
    CriteriaAnyRetrieveContent tinyint NOT NULL
);
GO

CREATE OR ALTER VIEW dbo.CarRules
AS
SELECT ID, CarCode, FactoryCode, InitialMake, InitialModel, SetMake, SetModel, SetRange,
       AlteringMake, AdditionsToMake, JoinCharacterToMakeCode, AlteringModel, AdditionsToModel, JoinCharacterToModelCode,
       AlteringRange, AdditionsToRange, JoinCharacterToRangeCode, Active, CreatedAt, DeactivatedAt
FROM dbo.CarRulesTable;
GO

CREATE OR ALTER VIEW dbo.RegistrationsRelationsView
AS
SELECT FieldName, FormattedField
FROM dbo.RegistrationsRelations;
GO

-- Registrations counted by the reports: DailyTax plus active tender vehicles, with the group of their vehicle code.
CREATE OR ALTER VIEW dbo.RegistrationsForReportingView
AS
SELECT r.[Κωδικός Περιοχής], r.[Κωδικός Οχήματος], r.[Κωδικός Εταιρείας], r.Make, r.[Μεικτό Βάρος],
       r.[Ημερομηνία Ταξινόμησης], r.[Πλήθος Ταξινομήσεων], c.GroupingForExporting, c.TypeAbbrev, l.Region
FROM (
    SELECT [Κωδικός Περιοχής], [Κωδικός Οχήματος], [Κωδικός Εταιρείας], Make, [Μεικτό Βάρος],
           [Ημερομηνία Ταξινόμησης], [Πλήθος Ταξινομήσεων]
    FROM dbo.DailyTax
    UNION ALL
    SELECT [Κωδικός Περιοχής], [Κωδικός Οχήματος], [Κωδικός Εταιρείας], Make, [Μεικτό Βάρος],
           [Ημερομηνία Ταξινόμησης], [Πλήθος Ταξινομήσεων]
    FROM dbo.TenderTable
    WHERE Active = 1
) AS r
INNER JOIN dbo.CarCodes AS c ON c.CarCode = r.[Κωδικός Οχήματος]
LEFT JOIN dbo.LocationCodes AS l ON l.AreaCode = r.[Κωδικός Περιοχής]
WHERE c.NeedToBeCorrelated = 1
  AND EXISTS (SELECT 1 FROM dbo.CarCodes AS g
              WHERE g.[Type for Reporting] = r.[Κωδικός Οχήματος]
                AND g.NeedToBeCorrelated = 1
                AND g.GroupingForExporting = c.GroupingForExporting);
GO

-- ===================== Import of ministry files =====================

-- The expected header line of the ministry file ('$'-separated).
CREATE OR ALTER PROCEDURE dbo.CreateTheHeadersOfMinistryFileSP
AS
BEGIN
    SET NOCOUNT ON;
    SELECT STRING_AGG(FieldName, N'$') WITHIN GROUP (ORDER BY FieldOrder) AS MinistryHeader
    FROM dbo.RegistrationsRelations;
END;
GO

-- Replaces the ministry vehicle code of a file's uncorrelated rows with its reporting code from CarCodes.
CREATE OR ALTER PROCEDURE dbo.UpdateDailyTaxCarCodeFromCarCodesSP
    @ImportedFromFile nvarchar(260) = NULL,
    @UpdatedFromAllRevCode int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @RowsUpdated int;

    UPDATE d
    SET [Κωδικός Οχήματος] = c.[Type for Reporting],
        UpdatedFromAllRevCode = @UpdatedFromAllRevCode,
        UpdatedFromAllRevDate = GETDATE()
    FROM dbo.DailyTax AS d
    INNER JOIN dbo.CarCodes AS c ON c.CarCode = d.[OriginalΚωδικόςΟχήματος]
    WHERE (@ImportedFromFile IS NULL OR d.ImportedFromFile = @ImportedFromFile)
      AND d.IDFromAllRev IS NULL
      AND c.[Type for Reporting] IS NOT NULL
      AND (d.[Κωδικός Οχήματος] IS NULL OR d.[Κωδικός Οχήματος] <> c.[Type for Reporting]);
    SET @RowsUpdated = @@ROWCOUNT;

    SELECT @RowsUpdated AS RowsUpdated;
END;
GO

-- Links uncorrelated DailyTax rows to their Allrev vehicle (an already linked DailyTax row of the same vehicle
-- takes precedence over an Allrev match) and takes over its code, make, model and range; then fixes the vehicle
-- code of linked rows whose Allrev reporting code differs.
CREATE OR ALTER PROCEDURE dbo.UpdateSpecificDailyTaxFromAllRevSP
    @ImportedFromFile nvarchar(260) = NULL,
    @ImerominiaTaksinomisis date = NULL,
    @UpdatedFromAllRevCode int
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Linked int = 0, @Fixed int = 0;

    CREATE TABLE #Match (UniqueID int NOT NULL PRIMARY KEY, AllRevID int NULL);

    INSERT INTO #Match (UniqueID, AllRevID)
    SELECT d.UniqueID,
           ISNULL(
               (SELECT MAX(o.IDFromAllRev)
                FROM dbo.DailyTax AS o
                WHERE o.IDFromAllRev IS NOT NULL
                  AND o.[Κωδικός Εργοστασίου] = d.[Κωδικός Εργοστασίου]
                  AND o.[Κωδικός Τύπου] = d.[Κωδικός Τύπου]
                  AND o.[OriginalΚωδικόςΟχήματος] = d.[OriginalΚωδικόςΟχήματος]
                  AND ISNULL(o.[Κυλινδρισμός], N'') = ISNULL(d.[Κυλινδρισμός], N'')),
               (SELECT MAX(a.ID)
                FROM dbo.Allrev AS a
                WHERE RIGHT(N'000' + a.COUNTRY, 3) + RIGHT(N'00' + a.FACTORY, 2) = d.[Κωδικός Εργοστασίου]
                  AND a.CODE = d.[Κωδικός Τύπου]
                  AND a.[TYPE] = d.[OriginalΚωδικόςΟχήματος]
                  AND (ISNULL(a.CC, 0) = 0 OR CAST(a.CC AS nvarchar(20)) = LTRIM(RTRIM(d.[Κυλινδρισμός])))))
    FROM dbo.DailyTax AS d
    WHERE d.IDFromAllRev IS NULL
      AND (@ImportedFromFile IS NULL OR d.ImportedFromFile = @ImportedFromFile)
      AND (@ImerominiaTaksinomisis IS NULL OR d.[Ημερομηνία Ταξινόμησης] = @ImerominiaTaksinomisis);

    BEGIN TRY
        BEGIN TRANSACTION;

        UPDATE d
        SET IDFromAllRev = a.ID,
            [Κωδικός Οχήματος] = ISNULL(a.[TYPE FOR REPORTING], d.[Κωδικός Οχήματος]),
            Make = ISNULL(a.MAKE, d.Make),
            Model = ISNULL(a.MODEL, d.Model),
            [Range] = ISNULL(a.[RANGE], d.[Range]),
            UpdatedFromAllRevCode = @UpdatedFromAllRevCode,
            UpdatedFromAllRevDate = GETDATE()
        FROM dbo.DailyTax AS d
        INNER JOIN #Match AS m ON m.UniqueID = d.UniqueID
        INNER JOIN dbo.Allrev AS a ON a.ID = m.AllRevID;
        SET @Linked = @@ROWCOUNT;

        UPDATE d
        SET [Κωδικός Οχήματος] = a.[TYPE FOR REPORTING],
            UpdatedFromAllRevCode = @UpdatedFromAllRevCode,
            UpdatedFromAllRevDate = GETDATE()
        FROM dbo.DailyTax AS d
        INNER JOIN dbo.Allrev AS a ON a.ID = d.IDFromAllRev
        WHERE (@ImportedFromFile IS NULL OR d.ImportedFromFile = @ImportedFromFile)
          AND (@ImerominiaTaksinomisis IS NULL OR d.[Ημερομηνία Ταξινόμησης] = @ImerominiaTaksinomisis)
          AND a.[TYPE FOR REPORTING] IS NOT NULL
          AND (d.[Κωδικός Οχήματος] IS NULL OR d.[Κωδικός Οχήματος] <> a.[TYPE FOR REPORTING]);
        SET @Fixed = @@ROWCOUNT;

        COMMIT TRANSACTION;
    END TRY
    BEGIN CATCH
        IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION;
        THROW;
    END CATCH;

    SELECT @Linked + @Fixed AS RowsUpdated;
END;
GO

-- One row per (file, registration date): [0] file key, [1] file name, [2] date.
CREATE OR ALTER PROCEDURE dbo.GetImportedFromFileSP
AS
BEGIN
    SET NOCOUNT ON;
    SELECT f.FileID AS ID,
           d.ImportedFromFile,
           CAST(d.[Ημερομηνία Ταξινόμησης] AS nvarchar(10)) AS [Ημερομηνία Ταξινόμησης],
           COUNT(*) AS [Εγγραφές],
           SUM(d.[Πλήθος Ταξινομήσεων]) AS [Πλήθος Ταξινομήσεων]
    FROM dbo.DailyTax AS d
    INNER JOIN (SELECT ImportedFromFile, MIN(UniqueID) AS FileID
                FROM dbo.DailyTax
                GROUP BY ImportedFromFile) AS f ON f.ImportedFromFile = d.ImportedFromFile
    GROUP BY f.FileID, d.ImportedFromFile, d.[Ημερομηνία Ταξινόμησης]
    ORDER BY f.FileID DESC, d.[Ημερομηνία Ταξινόμησης];
END;
GO

CREATE OR ALTER PROCEDURE dbo.DeleteDailyTaxByFileSP
    @ImportedFromFile nvarchar(260)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @RecordsAffected int;
    DELETE FROM dbo.DailyTax WHERE ImportedFromFile = @ImportedFromFile;
    SET @RecordsAffected = @@ROWCOUNT;
    SELECT @RecordsAffected AS RecordsAffected;
END;
GO

-- ===================== Correlation (MainForm, SelectionForm) =====================

-- The registrations of one day (all days when NULL) with their Allrev link as ID.
-- NoCorrelationIsNeeded (int): 1 when linked or when the vehicle code needs no correlation, else NULL.
-- Returned from a temp table so that DataTable.Load keeps every column writable.
CREATE OR ALTER PROCEDURE dbo.GetAnyAvaliableNewVehicleFromAllRevsSP
    @DateImportedFromMinistry datetime = NULL
AS
BEGIN
    SET NOCOUNT ON;
    SELECT d.UniqueID,
           d.IDFromAllRev AS ID,
           d.[Κωδικός Περιοχής], d.[Κωδικός Οχήματος], d.[Κωδικός Εργοστασίου], d.[Κωδικός Τύπου],
           d.Make, d.Model, d.[Range],
           d.[Απόσταση αξόνων 1-2], d.[Κυλινδρισμός], d.[Μεικτό Βάρος], d.[Αριθμός Επιβατών], d.[Κωδικός Καυσίμου],
           d.[Εκπομπές CO2], d.[V9 Περιβαλλοντική Οδηγία], d.[Κωδικός Εταιρείας], d.[Πόρτες],
           d.[Ημερομηνία Ταξινόμησης], d.[Πλήθος Ταξινομήσεων], d.ImportedFromFile, d.Deactivated, d.DeactivatedAt,
           d.UpdatedFromAllRevCode, d.UpdatedFromAllRevDate,
           ISNULL(d.[OriginalΚωδικόςΟχήματος], N'') AS [OriginalΚωδικόςΟχήματος],
           ISNULL(d.OriginalMake, N'') AS OriginalMake,
           ISNULL(d.OriginalModel, N'') AS OriginalModel,
           ISNULL(d.OriginalRange, N'') AS OriginalRange,
           ISNULL(d.[OriginalΚωδικόςΚαυσίμου], N'') AS [OriginalΚωδικόςΚαυσίμου],
           CASE WHEN d.IDFromAllRev IS NOT NULL OR c.NeedToBeCorrelated = 0 THEN 1 END AS NoCorrelationIsNeeded
    INTO #Day
    FROM dbo.DailyTax AS d
    LEFT JOIN dbo.CarCodes AS c ON c.CarCode = d.[Κωδικός Οχήματος]
    WHERE d.Deactivated = 0
      AND (@DateImportedFromMinistry IS NULL OR d.[Ημερομηνία Ταξινόμησης] = CAST(@DateImportedFromMinistry AS date));

    SELECT * FROM #Day ORDER BY [Ημερομηνία Ταξινόμησης], Make, Model, UniqueID;
END;
GO

-- Distinct values offered for one grid column: Make/Model/Range or any Allrev column (of one vehicle code when
-- given), the fuel codes, or the reporting vehicle codes (third column: the code they may replace).
CREATE OR ALTER PROCEDURE dbo.GetDistictFieldsFromAllRevBasedOnTypeSP
    @InputType nvarchar(10) = NULL,
    @InputField nvarchar(128)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Field nvarchar(128) = UPPER(LTRIM(RTRIM(REPLACE(REPLACE(@InputField, N'[', N''), N']', N''))));
    DECLARE @CanAlter bit = 0, @Column sysname = NULL, @Sql nvarchar(max), @Message nvarchar(400);

    IF @Field = UPPER(N'Κωδικός Καυσίμου')
    BEGIN
        SELECT FuelCode AS [Κωδικός Καυσίμου], FuelCode + N' - ' + GreekFuelName AS DisplayText
        FROM dbo.FuelCodes
        ORDER BY FuelCode;
        RETURN;
    END;

    IF @Field = UPPER(N'Κωδικός Οχήματος')
    BEGIN
        IF EXISTS (SELECT 1 FROM dbo.CarCodes WHERE CarCode = @InputType AND CanUserAlterTheCode = 1)
            SET @CanAlter = 1;
        SELECT c.CarCode AS [Κωδικός Οχήματος],
               c.CarCode + N' - ' + ISNULL(c.TypeRaw, N'') AS DisplayText,
               CASE WHEN @CanAlter = 1 THEN @InputType ELSE c.CarCode END AS FromCode
        FROM dbo.CarCodes AS c
        WHERE c.NeedToBeCorrelated = 1 AND c.CarCode = c.[Type for Reporting]
        ORDER BY c.CarCode;
        RETURN;
    END;

    SELECT @Column = COLUMN_NAME
    FROM INFORMATION_SCHEMA.COLUMNS
    WHERE TABLE_SCHEMA = N'dbo' AND TABLE_NAME = N'Allrev' AND UPPER(COLUMN_NAME) = @Field;

    IF @Column IS NULL
    BEGIN
        SET @Message = N'GetDistictFieldsFromAllRevBasedOnTypeSP: unknown column ' + ISNULL(@InputField, N'NULL');
        THROW 50000, @Message, 1;
    END;

    SET @Sql = N'SELECT DISTINCT ' + QUOTENAME(@Column) + N' FROM dbo.Allrev WHERE ' + QUOTENAME(@Column) + N' IS NOT NULL'
             + N' AND CAST(' + QUOTENAME(@Column) + N' AS nvarchar(200)) <> N'''''
             + N' AND (@InputType IS NULL OR [TYPE FOR REPORTING] = @InputType) ORDER BY ' + QUOTENAME(@Column) + N';';
    EXEC sys.sp_executesql @Sql, N'@InputType nvarchar(10)', @InputType = @InputType;
END;
GO

-- Candidate Allrev models: the ministry word is found in the model or the model in the word; the other
-- non-NULL criteria must match. When make and range are both fixed the word only orders the list.
CREATE OR ALTER PROCEDURE dbo.SeekingModelSP
    @SeekingModel nvarchar(150) = NULL,
    @GivingCOUNTRYFACTORY int = NULL,
    @GivingFuel int = NULL,
    @GivingMake nvarchar(150) = NULL,
    @GivingRange nvarchar(150) = NULL,
    @GivingCarType nvarchar(10) = NULL,
    @IsRangeFixed bit = 0,
    @IsMakeFixed bit = 0
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Word nvarchar(150) = UPPER(NULLIF(LTRIM(RTRIM(@SeekingModel)), N'')),
            @Make nvarchar(150) = NULLIF(LTRIM(RTRIM(@GivingMake)), N''),
            @Range nvarchar(150) = NULLIF(LTRIM(RTRIM(@GivingRange)), N''),
            @CarType nvarchar(10) = NULLIF(LTRIM(RTRIM(@GivingCarType)), N''),
            @Country nvarchar(3) = RIGHT(N'000' + CAST(@GivingCOUNTRYFACTORY / 100 AS nvarchar(10)), 3),
            @Factory nvarchar(2) = RIGHT(N'00' + CAST(@GivingCOUNTRYFACTORY % 100 AS nvarchar(10)), 2),
            @Fuel nvarchar(10) = CASE WHEN @GivingFuel >= 0 THEN CAST(@GivingFuel AS nvarchar(10)) END,
            @FilterWord bit = 1;
    IF @Word IS NULL OR (@IsMakeFixed = 1 AND @IsRangeFixed = 1) SET @FilterWord = 0;

    SELECT a.MAKE, a.MODEL, a.[RANGE], COUNT(*) AS Records
    FROM dbo.Allrev AS a
    WHERE a.MODEL IS NOT NULL
      AND (@CarType IS NULL OR a.[TYPE FOR REPORTING] = @CarType)
      AND (@Country IS NULL OR (RIGHT(N'000' + a.COUNTRY, 3) = @Country AND RIGHT(N'00' + a.FACTORY, 2) = @Factory))
      AND (@Fuel IS NULL OR a.FUEL = @Fuel OR a.FUEL = RIGHT(N'0' + @Fuel, 2))
      AND (@Make IS NULL OR a.MAKE = @Make)
      AND (@Range IS NULL OR a.[RANGE] = @Range)
      AND (@FilterWord = 0 OR CHARINDEX(@Word, UPPER(a.MODEL)) > 0
           OR (LEN(a.MODEL) >= 3 AND CHARINDEX(UPPER(a.MODEL), @Word) > 0))
    GROUP BY a.MAKE, a.MODEL, a.[RANGE]
    ORDER BY CASE WHEN @Word IS NOT NULL AND CHARINDEX(@Word, UPPER(a.MODEL)) > 0 THEN 0 ELSE 1 END,
             COUNT(*) DESC, a.MODEL, a.MAKE, a.[RANGE];
END;
GO

CREATE OR ALTER PROCEDURE dbo.SeekingMakeSP
    @SeekingMake nvarchar(150) = NULL,
    @GivingCOUNTRYFACTORY int = NULL,
    @GivingFuel int = NULL,
    @GivingModel nvarchar(150) = NULL,
    @GivingRange nvarchar(150) = NULL,
    @GivingCarType nvarchar(10) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Word nvarchar(150) = UPPER(NULLIF(LTRIM(RTRIM(@SeekingMake)), N'')),
            @Model nvarchar(150) = NULLIF(LTRIM(RTRIM(@GivingModel)), N''),
            @Range nvarchar(150) = NULLIF(LTRIM(RTRIM(@GivingRange)), N''),
            @CarType nvarchar(10) = NULLIF(LTRIM(RTRIM(@GivingCarType)), N''),
            @Country nvarchar(3) = RIGHT(N'000' + CAST(@GivingCOUNTRYFACTORY / 100 AS nvarchar(10)), 3),
            @Factory nvarchar(2) = RIGHT(N'00' + CAST(@GivingCOUNTRYFACTORY % 100 AS nvarchar(10)), 2),
            @Fuel nvarchar(10) = CASE WHEN @GivingFuel >= 0 THEN CAST(@GivingFuel AS nvarchar(10)) END;

    SELECT a.MAKE, a.MODEL, a.[RANGE], COUNT(*) AS Records
    FROM dbo.Allrev AS a
    WHERE a.MAKE IS NOT NULL
      AND (@CarType IS NULL OR a.[TYPE FOR REPORTING] = @CarType)
      AND (@Country IS NULL OR (RIGHT(N'000' + a.COUNTRY, 3) = @Country AND RIGHT(N'00' + a.FACTORY, 2) = @Factory))
      AND (@Fuel IS NULL OR a.FUEL = @Fuel OR a.FUEL = RIGHT(N'0' + @Fuel, 2))
      AND (@Model IS NULL OR a.MODEL = @Model)
      AND (@Range IS NULL OR a.[RANGE] = @Range)
      AND (@Word IS NULL OR CHARINDEX(@Word, UPPER(a.MAKE)) > 0
           OR (LEN(a.MAKE) >= 3 AND CHARINDEX(UPPER(a.MAKE), @Word) > 0))
    GROUP BY a.MAKE, a.MODEL, a.[RANGE]
    ORDER BY CASE WHEN @Word IS NOT NULL AND CHARINDEX(@Word, UPPER(a.MAKE)) > 0 THEN 0 ELSE 1 END,
             COUNT(*) DESC, a.MAKE, a.MODEL, a.[RANGE];
END;
GO

CREATE OR ALTER PROCEDURE dbo.SeekingRangeSP
    @SeekingRange nvarchar(150) = NULL,
    @GivingCOUNTRYFACTORY int = NULL,
    @GivingFuel int = NULL,
    @GivingMake nvarchar(150) = NULL,
    @GivingModel nvarchar(150) = NULL,
    @GivingCarType nvarchar(10) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Word nvarchar(150) = UPPER(NULLIF(LTRIM(RTRIM(@SeekingRange)), N'')),
            @Make nvarchar(150) = NULLIF(LTRIM(RTRIM(@GivingMake)), N''),
            @Model nvarchar(150) = NULLIF(LTRIM(RTRIM(@GivingModel)), N''),
            @CarType nvarchar(10) = NULLIF(LTRIM(RTRIM(@GivingCarType)), N''),
            @Country nvarchar(3) = RIGHT(N'000' + CAST(@GivingCOUNTRYFACTORY / 100 AS nvarchar(10)), 3),
            @Factory nvarchar(2) = RIGHT(N'00' + CAST(@GivingCOUNTRYFACTORY % 100 AS nvarchar(10)), 2),
            @Fuel nvarchar(10) = CASE WHEN @GivingFuel >= 0 THEN CAST(@GivingFuel AS nvarchar(10)) END;

    SELECT a.MAKE, a.MODEL, a.[RANGE], COUNT(*) AS Records
    FROM dbo.Allrev AS a
    WHERE a.[RANGE] IS NOT NULL
      AND (@CarType IS NULL OR a.[TYPE FOR REPORTING] = @CarType)
      AND (@Country IS NULL OR (RIGHT(N'000' + a.COUNTRY, 3) = @Country AND RIGHT(N'00' + a.FACTORY, 2) = @Factory))
      AND (@Fuel IS NULL OR a.FUEL = @Fuel OR a.FUEL = RIGHT(N'0' + @Fuel, 2))
      AND (@Make IS NULL OR a.MAKE = @Make)
      AND (@Model IS NULL OR a.MODEL = @Model)
      AND (@Word IS NULL OR CHARINDEX(@Word, UPPER(a.[RANGE])) > 0
           OR (LEN(a.[RANGE]) >= 3 AND CHARINDEX(UPPER(a.[RANGE]), @Word) > 0))
    GROUP BY a.MAKE, a.MODEL, a.[RANGE]
    ORDER BY CASE WHEN @Word IS NOT NULL AND CHARINDEX(@Word, UPPER(a.[RANGE])) > 0 THEN 0 ELSE 1 END,
             COUNT(*) DESC, a.[RANGE], a.MAKE, a.MODEL;
END;
GO

-- After a row went into Allrev: links the uncorrelated DailyTax rows of that vehicle (factory, type code, ministry
-- vehicle code, engine capacity) to the new ID with the corrected values; returns their count.
CREATE OR ALTER PROCEDURE dbo.UpdateSpecificDailyTaxIDFromAllRevSP
    @COUNTRY nvarchar(50) = NULL,
    @FACTORY nvarchar(100) = NULL,
    @CODE nvarchar(50) = NULL,
    @TYPE nvarchar(5) = NULL,
    @TYPE_FOR_REPORTING nvarchar(5) = NULL,
    @MAKE nvarchar(100) = NULL,
    @MODEL nvarchar(100) = NULL,
    @RANGE nvarchar(100) = NULL,
    @CC int = NULL,
    @GVW int = NULL,
    @SEATS int = NULL,
    @DOORS nvarchar(10) = NULL,
    @FUEL nvarchar(50) = NULL,
    @V4x4 nvarchar(100) = NULL,
    @NewUSED nvarchar(50) = NULL,
    @NewID int,
    @UpdatedFromAllRevCode int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @RowsUpdated int = 0;

    IF EXISTS (SELECT 1 FROM dbo.Allrev WHERE ID = @NewID)
    BEGIN
        UPDATE dbo.DailyTax
        SET IDFromAllRev = @NewID,
            [Κωδικός Οχήματος] = ISNULL(@TYPE_FOR_REPORTING, [Κωδικός Οχήματος]),
            Make = ISNULL(@MAKE, Make),
            Model = ISNULL(@MODEL, Model),
            [Range] = ISNULL(@RANGE, [Range]),
            UpdatedFromAllRevCode = @UpdatedFromAllRevCode,
            UpdatedFromAllRevDate = GETDATE()
        WHERE IDFromAllRev IS NULL
          AND [Κωδικός Εργοστασίου] = RIGHT(N'000' + @COUNTRY, 3) + RIGHT(N'00' + @FACTORY, 2)
          AND [Κωδικός Τύπου] = @CODE
          AND [OriginalΚωδικόςΟχήματος] = @TYPE
          AND (ISNULL(@CC, 0) = 0 OR LTRIM(RTRIM([Κυλινδρισμός])) = CAST(@CC AS nvarchar(20)));
        SET @RowsUpdated = @@ROWCOUNT;
    END;

    SELECT @RowsUpdated AS RowsUpdated;
END;
GO

-- Pushes an Allrev make/model/range edit into the DailyTax rows linked to that Allrev ID (NULL keeps a value).
-- It does not read Allrev: the callers hold the Allrev row in an open transaction of their own.
CREATE OR ALTER PROCEDURE dbo.UpdateDailyTaxMakeModelRangeByIDFromAllRevSP
    @MAKE nvarchar(100) = NULL,
    @MODEL nvarchar(100) = NULL,
    @RANGE nvarchar(100) = NULL,
    @IDFromAllRev int,
    @UpdatedFromAllRevCode int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @RowsUpdated int;

    UPDATE dbo.DailyTax
    SET Make = ISNULL(@MAKE, Make),
        Model = ISNULL(@MODEL, Model),
        [Range] = ISNULL(@RANGE, [Range]),
        UpdatedFromAllRevCode = @UpdatedFromAllRevCode,
        UpdatedFromAllRevDate = GETDATE()
    WHERE IDFromAllRev = @IDFromAllRev;
    SET @RowsUpdated = @@ROWCOUNT;

    SELECT CAST(@RowsUpdated AS int) AS RowsUpdated;
END;
GO

-- ===================== Car rules =====================

-- Criterion rows of the active rules (all when a filter is NULL), grouped by rule ID; Set* include the additions.
CREATE OR ALTER PROCEDURE dbo.SeekingCarRuleSP
    @ProvidingMake nvarchar(150) = NULL,
    @ProvidingModel nvarchar(150) = NULL,
    @ProvidingCarCode nvarchar(10) = NULL
AS
BEGIN
    SET NOCOUNT ON;
    SELECT r.ID, r.CarCode, r.InitialMake, r.InitialModel,
           k.CriteriaWebSeakString, k.CriteriaWebRetrieveString, k.CriteriaAnyRetrieveContent,
           cc.SearchingCommand, n.CNTPerID,
           CASE WHEN r.AlteringMake = 1
                THEN ISNULL(r.SetMake, N'') + ISNULL(jm.OutputCharacter, N'') + LTRIM(RTRIM(ISNULL(r.AdditionsToMake, N'')))
                ELSE r.SetMake END AS SetMake,
           CASE WHEN r.AlteringModel = 1
                THEN ISNULL(r.SetModel, N'') + ISNULL(jo.OutputCharacter, N'') + LTRIM(RTRIM(ISNULL(r.AdditionsToModel, N'')))
                ELSE r.SetModel END AS SetModel,
           CASE WHEN r.AlteringRange = 1
                THEN ISNULL(r.SetRange, N'') + ISNULL(jr.OutputCharacter, N'') + LTRIM(RTRIM(ISNULL(r.AdditionsToRange, N'')))
                ELSE r.SetRange END AS SetRange,
           r.CreatedAt
    FROM dbo.CarRulesTable AS r
    INNER JOIN dbo.CarRulesCriteriaTable AS k ON k.CarRuleID = r.ID
    INNER JOIN (SELECT CarRuleID, COUNT(*) AS CNTPerID
                FROM dbo.CarRulesCriteriaTable
                GROUP BY CarRuleID) AS n ON n.CarRuleID = r.ID
    INNER JOIN dbo.CarRulesCriteriaCodes AS cc ON cc.CarCodeCriteria = k.CriteriaAnyRetrieveContent
    LEFT JOIN dbo.CarRulesAdditionsCharactersCodes AS jm ON jm.CharacterAdditionCode = r.JoinCharacterToMakeCode
    LEFT JOIN dbo.CarRulesAdditionsCharactersCodes AS jo ON jo.CharacterAdditionCode = r.JoinCharacterToModelCode
    LEFT JOIN dbo.CarRulesAdditionsCharactersCodes AS jr ON jr.CharacterAdditionCode = r.JoinCharacterToRangeCode
    WHERE r.Active = 1
      AND (@ProvidingCarCode IS NULL OR r.CarCode = @ProvidingCarCode)
      AND (@ProvidingMake IS NULL OR r.InitialMake = @ProvidingMake)
      AND (@ProvidingModel IS NULL OR ISNULL(r.InitialModel, N'') = @ProvidingModel)
    ORDER BY r.ID, k.CriteriaOrder;
END;
GO

-- Inserts a rule and its one or two criteria in one transaction. Errors: 50000 incomplete rule,
-- 50001 the same active rule exists, 50002 criterion B incomplete or the same as A.
CREATE OR ALTER PROCEDURE dbo.InsertNewRules2BothTablesSP
    @CarCode nvarchar(10) = NULL,
    @InitialMake nvarchar(150) = NULL,
    @InitialModel nvarchar(150) = NULL,
    @ACriteriaWebSeakString nvarchar(250) = NULL,
    @ACriteriaWebRetrieveString nvarchar(250) = NULL,
    @ACriteriaAnyRetrieveContent tinyint = NULL,
    @BCriteriaWebSeakString nvarchar(250) = NULL,
    @BCriteriaWebRetrieveString nvarchar(250) = NULL,
    @BCriteriaAnyRetrieveContent tinyint = NULL,
    @SetMake nvarchar(150) = NULL,
    @SetModel nvarchar(150) = NULL,
    @SetRange nvarchar(150) = NULL,
    @AlteringMake bit = 0,
    @AdditionsToMake nvarchar(100) = NULL,
    @JoinCharacterToMakeCode int = NULL,
    @AlteringModel bit = 0,
    @AdditionsToModel nvarchar(100) = NULL,
    @JoinCharacterToModelCode int = NULL,
    @AlteringRange bit = 0,
    @AdditionsToRange nvarchar(100) = NULL,
    @JoinCharacterToRangeCode int = NULL,
    @NewID int = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @ExistingID int, @Message nvarchar(400);
    SET @NewID = NULL;

    IF @CarCode IS NULL OR @InitialMake IS NULL OR @ACriteriaWebSeakString IS NULL OR @ACriteriaWebRetrieveString IS NULL
       OR NOT EXISTS (SELECT 1 FROM dbo.CarRulesCriteriaCodes WHERE CarCodeCriteria = @ACriteriaAnyRetrieveContent)
    BEGIN
        THROW 50000, N'Ο κανόνας χρειάζεται κωδικό οχήματος, κατασκευαστή και πλήρες κριτήριο Α.', 1;
    END;

    IF @BCriteriaWebSeakString IS NOT NULL
       AND (@BCriteriaWebRetrieveString IS NULL OR @BCriteriaWebSeakString = @ACriteriaWebSeakString
            OR NOT EXISTS (SELECT 1 FROM dbo.CarRulesCriteriaCodes WHERE CarCodeCriteria = @BCriteriaAnyRetrieveContent))
    BEGIN
        THROW 50002, N'Το κριτήριο Β πρέπει να είναι πλήρες και διαφορετικό από το κριτήριο Α.', 1;
    END;

    SELECT @ExistingID = MIN(r.ID)
    FROM dbo.CarRulesTable AS r
    WHERE r.Active = 1
      AND r.CarCode = @CarCode
      AND r.InitialMake = @InitialMake
      AND ISNULL(r.InitialModel, N'') = ISNULL(@InitialModel, N'')
      AND EXISTS (SELECT 1 FROM dbo.CarRulesCriteriaTable AS k
                  WHERE k.CarRuleID = r.ID AND k.CriteriaOrder = 1
                    AND k.CriteriaWebSeakString = @ACriteriaWebSeakString
                    AND k.CriteriaWebRetrieveString = @ACriteriaWebRetrieveString
                    AND k.CriteriaAnyRetrieveContent = @ACriteriaAnyRetrieveContent)
      AND ((@BCriteriaWebSeakString IS NULL
            AND NOT EXISTS (SELECT 1 FROM dbo.CarRulesCriteriaTable AS k WHERE k.CarRuleID = r.ID AND k.CriteriaOrder = 2))
           OR EXISTS (SELECT 1 FROM dbo.CarRulesCriteriaTable AS k
                      WHERE k.CarRuleID = r.ID AND k.CriteriaOrder = 2
                        AND k.CriteriaWebSeakString = @BCriteriaWebSeakString
                        AND k.CriteriaWebRetrieveString = @BCriteriaWebRetrieveString
                        AND k.CriteriaAnyRetrieveContent = @BCriteriaAnyRetrieveContent));

    IF @ExistingID IS NOT NULL
    BEGIN
        SET @Message = N'Υπάρχει ήδη ενεργός κανόνας με τα ίδια στοιχεία (ID = ' + CAST(@ExistingID AS nvarchar(10)) + N').';
        THROW 50001, @Message, 1;
    END;

    BEGIN TRY
        BEGIN TRANSACTION;

        INSERT INTO dbo.CarRulesTable
            (CarCode, InitialMake, InitialModel, SetMake, SetModel, SetRange,
             AlteringMake, AdditionsToMake, JoinCharacterToMakeCode,
             AlteringModel, AdditionsToModel, JoinCharacterToModelCode,
             AlteringRange, AdditionsToRange, JoinCharacterToRangeCode, Active, CreatedAt)
        VALUES
            (@CarCode, @InitialMake, @InitialModel, @SetMake, @SetModel, @SetRange,
             CASE WHEN @AlteringMake = 1 THEN 1 ELSE 0 END, @AdditionsToMake, NULLIF(@JoinCharacterToMakeCode, 0),
             CASE WHEN @AlteringModel = 1 THEN 1 ELSE 0 END, @AdditionsToModel, NULLIF(@JoinCharacterToModelCode, 0),
             CASE WHEN @AlteringRange = 1 THEN 1 ELSE 0 END, @AdditionsToRange, NULLIF(@JoinCharacterToRangeCode, 0), 1, GETDATE());
        SET @NewID = CAST(SCOPE_IDENTITY() AS int);

        INSERT INTO dbo.CarRulesCriteriaTable
            (CarRuleID, CriteriaOrder, CriteriaWebSeakString, CriteriaWebRetrieveString, CriteriaAnyRetrieveContent)
        VALUES (@NewID, 1, @ACriteriaWebSeakString, @ACriteriaWebRetrieveString, @ACriteriaAnyRetrieveContent);

        IF @BCriteriaWebSeakString IS NOT NULL
            INSERT INTO dbo.CarRulesCriteriaTable
                (CarRuleID, CriteriaOrder, CriteriaWebSeakString, CriteriaWebRetrieveString, CriteriaAnyRetrieveContent)
            VALUES (@NewID, 2, @BCriteriaWebSeakString, @BCriteriaWebRetrieveString, @BCriteriaAnyRetrieveContent);

        COMMIT TRANSACTION;
    END TRY
    BEGIN CATCH
        IF @@TRANCOUNT > 0 ROLLBACK TRANSACTION;
        SET @NewID = NULL;
        THROW;
    END CATCH;

    RETURN 0;
END;
GO

-- Soft-deletes a rule. Errors: 50000 no such rule, 50001 already inactive.
CREATE OR ALTER PROCEDURE dbo.DeactivateCarRuleSP
    @Id int,
    @RowsUpdatedFromCarRulesTable int = NULL OUTPUT
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Message nvarchar(400);
    SET @RowsUpdatedFromCarRulesTable = 0;

    IF NOT EXISTS (SELECT 1 FROM dbo.CarRulesTable WHERE ID = @Id)
    BEGIN
        SET @Message = N'Δεν υπάρχει κανόνας με ID = ' + ISNULL(CAST(@Id AS nvarchar(10)), N'NULL') + N'.';
        THROW 50000, @Message, 1;
    END;

    UPDATE dbo.CarRulesTable
    SET Active = 0, DeactivatedAt = GETDATE()
    WHERE ID = @Id AND Active = 1;
    SET @RowsUpdatedFromCarRulesTable = @@ROWCOUNT;

    IF @RowsUpdatedFromCarRulesTable = 0
    BEGIN
        SET @Message = N'Ο κανόνας με ID = ' + CAST(@Id AS nvarchar(10)) + N' είναι ήδη ανενεργός.';
        THROW 50001, @Message, 1;
    END;
END;
GO

-- Text values of CarRulesTable that end with a space ('<' marks the end in IssueColumnValue).
CREATE OR ALTER PROCEDURE dbo.CheckCarRulesSP
AS
BEGIN
    SET NOCOUNT ON;
    SELECT v.ID, v.ColumnName, v.ColumnValue, v.ColumnValue + N'<' AS IssueColumnValue
    FROM (
        SELECT ID, N'CarCode' AS ColumnName, CarCode AS ColumnValue FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'InitialMake', InitialMake FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'InitialModel', InitialModel FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'SetMake', SetMake FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'SetModel', SetModel FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'SetRange', SetRange FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'AdditionsToMake', AdditionsToMake FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'AdditionsToModel', AdditionsToModel FROM dbo.CarRulesTable
        UNION ALL SELECT ID, N'AdditionsToRange', AdditionsToRange FROM dbo.CarRulesTable
    ) AS v
    WHERE v.ColumnValue LIKE N'% '
    ORDER BY v.ID, v.ColumnName;
END;
GO

-- ===================== Allrev and segmentation =====================

-- Allrev rows registered in the month (key like MAR25) or added to Allrev in it ([4X4] holds that key), one row
-- per Allrev ID and ministry description, with the Original* values beside MAKE/MODEL/RANGE.
CREATE OR ALTER PROCEDURE dbo.GetAllRevDataAndAlsoDailyDataForSpecificMonthSP
    @SelectedMonth nvarchar(10)
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Key nvarchar(10) = UPPER(LTRIM(RTRIM(@SelectedMonth))),
            @MonthPos int, @Year int, @From date, @To date, @Message nvarchar(200);

    SET @MonthPos = CHARINDEX(LEFT(@Key, 3), N'JANFEBMARAPRMAYJUNJULAUGSEPOCTNOVDEC');
    BEGIN TRY
        SET @Year = 2000 + CAST(SUBSTRING(@Key, 4, 2) AS int);
    END TRY
    BEGIN CATCH
        SET @Year = NULL;
    END CATCH;
    IF LEN(@Key) <> 5 OR @MonthPos = 0 OR (@MonthPos - 1) % 3 <> 0 OR @Year IS NULL
    BEGIN
        SET @Message = N'Μη έγκυρος μήνας: ' + ISNULL(@SelectedMonth, N'NULL') + N' (π.χ. MAR25).';
        THROW 50000, @Message, 1;
    END;
    SET @From = DATEFROMPARTS(@Year, (@MonthPos + 2) / 3, 1);
    SET @To = DATEADD(MONTH, 1, @From);

    SELECT d.IDFromAllRev,
           ISNULL(d.OriginalMake, N'') AS OriginalMake,
           ISNULL(d.OriginalModel, N'') AS OriginalModel,
           ISNULL(d.OriginalRange, N'') AS OriginalRange,
           SUM(d.[Πλήθος Ταξινομήσεων]) AS Registrations,
           MIN(d.[Ημερομηνία Ταξινόμησης]) AS FirstRegistration,
           MAX(d.[Ημερομηνία Ταξινόμησης]) AS LastRegistration
    INTO #Month
    FROM dbo.DailyTax AS d
    WHERE d.IDFromAllRev IS NOT NULL
      AND d.[Ημερομηνία Ταξινόμησης] >= @From AND d.[Ημερομηνία Ταξινόμησης] < @To
    GROUP BY d.IDFromAllRev, ISNULL(d.OriginalMake, N''), ISNULL(d.OriginalModel, N''), ISNULL(d.OriginalRange, N'');

    SELECT a.ID, a.COUNTRY, a.FACTORY, a.CODE, a.[TYPE], a.[TYPE FOR REPORTING],
           a.MAKE, ISNULL(m.OriginalMake, N'') AS OriginalMake,
           a.MODEL, ISNULL(m.OriginalModel, N'') AS OriginalMODEL,
           a.[RANGE], ISNULL(m.OriginalRange, N'') AS OriginalRANGE,
           a.CC, a.GVW, a.SEATS, a.DOORS, a.FUEL, a.[4X4], a.[NEW USED], a.[Special Category],
           ISNULL(m.Registrations, 0) AS [Πλήθος Ταξινομήσεων], m.FirstRegistration, m.LastRegistration
    FROM dbo.Allrev AS a
    LEFT JOIN #Month AS m ON m.IDFromAllRev = a.ID
    WHERE m.IDFromAllRev IS NOT NULL OR a.[4X4] = @Key
    ORDER BY a.MAKE, a.MODEL, a.[RANGE], a.ID;
END;
GO

-- Passenger-car Allrev vehicles registered in the date range against SegmentTable: the Segment columns from the
-- make+range match (ShouldBeFixed when there is none), ISSUEINMAKE when not even the make matches.
CREATE OR ALTER PROCEDURE dbo.RetrieveSegmentationStatusSP
    @DateStartImported datetime,
    @DateEndImported datetime
AS
BEGIN
    SET NOCOUNT ON;
    SELECT DISTINCT d.IDFromAllRev AS ID
    INTO #Ids
    FROM dbo.DailyTax AS d
    WHERE d.IDFromAllRev IS NOT NULL
      AND d.[Ημερομηνία Ταξινόμησης] >= CAST(@DateStartImported AS date)
      AND d.[Ημερομηνία Ταξινόμησης] <= CAST(@DateEndImported AS date);

    SELECT a.ID, a.MAKE AS Make, a.MODEL AS Model, a.[RANGE] AS [Range],
           sr.Make AS [Segment Make], sr.[Range] AS [Segment Range], sr.Segment,
           CASE WHEN sr.[Range] IS NULL THEN 1 ELSE 0 END AS ShouldBeFixed,
           CASE WHEN sm.Make IS NULL THEN 1 ELSE 0 END AS ISSUEINMAKE,
           0 AS FIXEDMAKE,
           0 AS FIXEDRANGE,
           CAST(NULL AS nvarchar(100)) AS OLDMAKE,
           CAST(NULL AS nvarchar(100)) AS OLDRANGE
    FROM #Ids AS i
    INNER JOIN dbo.Allrev AS a ON a.ID = i.ID
    INNER JOIN dbo.CarCodes AS c ON c.CarCode = a.[TYPE FOR REPORTING] AND c.GroupingForExporting = N'1'
    LEFT JOIN (SELECT DISTINCT Make FROM dbo.SegmentTable) AS sm ON sm.Make = a.MAKE
    LEFT JOIN (SELECT Make, [Range], MIN(Segment) AS Segment
               FROM dbo.SegmentTable
               GROUP BY Make, [Range]) AS sr ON sr.Make = a.MAKE AND sr.[Range] = a.[RANGE]
    ORDER BY ShouldBeFixed DESC, a.MAKE, a.MODEL, a.[RANGE];
END;
GO

-- @SeekingRange = 1: the SegmentTable ranges of the make; 0: SegmentTable makes spelled like it (all makes if none).
CREATE OR ALTER PROCEDURE dbo.RetrieveRangeProvidingMakeFromSegmentTableSP
    @Make nvarchar(100),
    @SeekingRange bit = 1
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Key nvarchar(100) = REPLACE(REPLACE(REPLACE(UPPER(LTRIM(RTRIM(ISNULL(@Make, N'')))), N' ', N''), N'-', N''), N'.', N'');

    IF @SeekingRange IS NULL OR @SeekingRange = 1
    BEGIN
        SELECT DISTINCT [Range]
        FROM dbo.SegmentTable
        WHERE Make = @Make
        ORDER BY [Range];
        RETURN;
    END;

    SELECT DISTINCT Make, REPLACE(REPLACE(REPLACE(UPPER(LTRIM(RTRIM(Make))), N' ', N''), N'-', N''), N'.', N'') AS MakeKey
    INTO #Makes
    FROM dbo.SegmentTable;

    CREATE TABLE #Found (Make nvarchar(100) NOT NULL);
    INSERT INTO #Found (Make)
    SELECT Make
    FROM #Makes
    WHERE @Key <> N''
      AND (MakeKey = @Key OR LEFT(MakeKey, 3) = LEFT(@Key, 3)
           OR CHARINDEX(@Key, MakeKey) > 0 OR (MakeKey <> N'' AND CHARINDEX(MakeKey, @Key) > 0));
    IF NOT EXISTS (SELECT 1 FROM #Found)
        INSERT INTO #Found (Make) SELECT Make FROM #Makes;

    SELECT Make FROM #Found ORDER BY Make;
END;
GO

-- The WebTAO parameters of one Allrev vehicle: WebCode (Coox), COUNTRYFACTORY (COER) and CODE (Coty).
CREATE OR ALTER PROCEDURE dbo.GetCarInformationFromAllRevUsingIDSP
    @ID int
AS
BEGIN
    SET NOCOUNT ON;
    SELECT a.ID,
           ISNULL(NULLIF(LTRIM(RTRIM(c.WebCode)), N''), N'n/a') AS WebCode,
           ISNULL(a.COUNTRY, N'0') + RIGHT(N'00' + ISNULL(a.FACTORY, N''), 2) AS COUNTRYFACTORY,
           a.CODE, a.MAKE, a.MODEL, a.[RANGE]
    FROM dbo.Allrev AS a
    LEFT JOIN dbo.CarCodes AS c ON c.CarCode = a.[TYPE FOR REPORTING]
    WHERE a.ID = @ID;
END;
GO

-- ===================== Reports =====================

-- Brands by territory for one group (1 cars, 2 trucks, 3 buses) and optional weight band:
-- BRAND, the 11 regions, TOTAL, % (text, last); the GRAND TOTAL row comes last.
CREATE OR ALTER PROCEDURE dbo.CreateDailyReportingWithPercentanceSP
    @DateStartImported datetime,
    @DateEndImported datetime,
    @GroupingForExporting nvarchar(1),
    @GVWlow int = NULL,
    @GVWhigh int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @GrandTotal int;

    SELECT UPPER(ISNULL(NULLIF(LTRIM(RTRIM(Make)), N''), N'UNKNOWN')) AS BRAND, Region, [Πλήθος Ταξινομήσεων] AS N
    INTO #R
    FROM dbo.RegistrationsForReportingView
    WHERE GroupingForExporting = @GroupingForExporting
      AND [Ημερομηνία Ταξινόμησης] >= CAST(@DateStartImported AS date)
      AND [Ημερομηνία Ταξινόμησης] <= CAST(@DateEndImported AS date)
      AND ((@GVWlow IS NULL AND @GVWhigh IS NULL)
           OR ([Μεικτό Βάρος] >= ISNULL(@GVWlow, 0) AND [Μεικτό Βάρος] <= ISNULL(@GVWhigh, 2147483647)));

    SELECT 0 AS SortKey, BRAND,
           SUM(CASE WHEN Region = N'ATHENS' THEN N ELSE 0 END) AS [ATHENS],
           SUM(CASE WHEN Region = N'SALONICA' THEN N ELSE 0 END) AS [SALONICA],
           SUM(CASE WHEN Region = N'EPIRUS' THEN N ELSE 0 END) AS [EPIRUS],
           SUM(CASE WHEN Region = N'THESSALY' THEN N ELSE 0 END) AS [THESSALY],
           SUM(CASE WHEN Region = N'THRACE' THEN N ELSE 0 END) AS [THRACE],
           SUM(CASE WHEN Region = N'CRETE' THEN N ELSE 0 END) AS [CRETE],
           SUM(CASE WHEN Region = N'MACEDONIA' THEN N ELSE 0 END) AS [MACEDONIA],
           SUM(CASE WHEN Region = N'AEGEAN ISL' THEN N ELSE 0 END) AS [AEGEAN ISL],
           SUM(CASE WHEN Region = N'IONIAN ISL' THEN N ELSE 0 END) AS [IONIAN ISL],
           SUM(CASE WHEN Region = N'PELOPONESE' THEN N ELSE 0 END) AS [PELOPONESE],
           SUM(CASE WHEN Region = N'CENTRAL GR' THEN N ELSE 0 END) AS [CENTRAL GR],
           SUM(N) AS TOTAL
    INTO #F
    FROM #R
    GROUP BY BRAND;

    SELECT @GrandTotal = ISNULL(SUM(TOTAL), 0) FROM #F;

    INSERT INTO #F (SortKey, BRAND, [ATHENS], [SALONICA], [EPIRUS], [THESSALY], [THRACE], [CRETE], [MACEDONIA],
                    [AEGEAN ISL], [IONIAN ISL], [PELOPONESE], [CENTRAL GR], TOTAL)
    SELECT 1, N'GRAND TOTAL', ISNULL(SUM([ATHENS]), 0), ISNULL(SUM([SALONICA]), 0), ISNULL(SUM([EPIRUS]), 0),
           ISNULL(SUM([THESSALY]), 0), ISNULL(SUM([THRACE]), 0), ISNULL(SUM([CRETE]), 0), ISNULL(SUM([MACEDONIA]), 0),
           ISNULL(SUM([AEGEAN ISL]), 0), ISNULL(SUM([IONIAN ISL]), 0), ISNULL(SUM([PELOPONESE]), 0),
           ISNULL(SUM([CENTRAL GR]), 0), @GrandTotal
    FROM #F;

    SELECT BRAND, [ATHENS], [SALONICA], [EPIRUS], [THESSALY], [THRACE], [CRETE], [MACEDONIA],
           [AEGEAN ISL], [IONIAN ISL], [PELOPONESE], [CENTRAL GR], TOTAL,
           CAST(CAST(CASE WHEN @GrandTotal = 0 THEN 0 ELSE 100.0 * TOTAL / @GrandTotal END AS decimal(5,2)) AS nvarchar(10)) + N'%' AS [%]
    FROM #F
    ORDER BY SortKey, TOTAL DESC, BRAND;
END;
GO

-- Brands by registration day (one column dd/MM per day with registrations), TOTAL, % (last); GRAND TOTAL row last.
CREATE OR ALTER PROCEDURE dbo.CreateMonthlyReportingWithPercentanceSP
    @DateStartImported datetime,
    @DateEndImported datetime,
    @GroupingForExporting nvarchar(1),
    @GVWlow int = NULL,
    @GVWhigh int = NULL
AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @GrandTotal int, @Cols nvarchar(max), @Sql nvarchar(max);

    SELECT UPPER(ISNULL(NULLIF(LTRIM(RTRIM(Make)), N''), N'UNKNOWN')) AS BRAND,
           [Ημερομηνία Ταξινόμησης] AS RegDate, [Πλήθος Ταξινομήσεων] AS N
    INTO #R
    FROM dbo.RegistrationsForReportingView
    WHERE GroupingForExporting = @GroupingForExporting
      AND [Ημερομηνία Ταξινόμησης] >= CAST(@DateStartImported AS date)
      AND [Ημερομηνία Ταξινόμησης] <= CAST(@DateEndImported AS date)
      AND ((@GVWlow IS NULL AND @GVWhigh IS NULL)
           OR ([Μεικτό Βάρος] >= ISNULL(@GVWlow, 0) AND [Μεικτό Βάρος] <= ISNULL(@GVWhigh, 2147483647)));

    SELECT 0 AS SortKey, BRAND, SUM(N) AS TOTAL
    INTO #F
    FROM #R
    GROUP BY BRAND;
    SELECT @GrandTotal = ISNULL(SUM(TOTAL), 0) FROM #F;
    INSERT INTO #F (SortKey, BRAND, TOTAL) VALUES (1, N'GRAND TOTAL', @GrandTotal);

    SELECT DISTINCT RegDate INTO #Days FROM #R;
    SELECT d.RegDate,
           (SELECT COUNT(*) FROM #Days AS e WHERE e.RegDate <= d.RegDate) AS DayNo,
           RIGHT(N'0' + CAST(DAY(d.RegDate) AS nvarchar(2)), 2) + N'/' + RIGHT(N'0' + CAST(MONTH(d.RegDate) AS nvarchar(2)), 2) AS DayLabel
    INTO #D
    FROM #Days AS d;

    SELECT @Cols = STRING_AGG(CAST(N'SUM(CASE WHEN x.DayNo = ' + CAST(DayNo AS nvarchar(10)) + N' THEN x.N ELSE 0 END) AS '
                                   + QUOTENAME(DayLabel) AS nvarchar(max)), N', ') WITHIN GROUP (ORDER BY DayNo)
    FROM #D;

    SET @Sql = N'SELECT f.BRAND, ' + ISNULL(@Cols + N', ', N'') + N'f.TOTAL, '
             + N'CAST(CAST(CASE WHEN @GrandTotal = 0 THEN 0 ELSE 100.0 * f.TOTAL / @GrandTotal END AS decimal(5,2)) AS nvarchar(10)) + N''%'' AS [%] '
             + N'FROM #F AS f LEFT JOIN (SELECT r.BRAND, d.DayNo, r.N FROM #R AS r INNER JOIN #D AS d ON d.RegDate = r.RegDate) AS x '
             + N'ON (x.BRAND = f.BRAND OR f.SortKey = 1) '
             + N'GROUP BY f.SortKey, f.BRAND, f.TOTAL ORDER BY f.SortKey, f.TOTAL DESC, f.BRAND;';
    EXEC sys.sp_executesql @Sql, N'@GrandTotal int', @GrandTotal = @GrandTotal;
END;
GO

-- Indicative daily data: one row per registration date with the registrations of each report group and band.
CREATE OR ALTER PROCEDURE dbo.CreateXLSReportSP
    @DateStartImported datetime,
    @DateEndImported datetime
AS
BEGIN
    SET NOCOUNT ON;
    SELECT [Ημερομηνία Ταξινόμησης] AS RegistrationDate,
           SUM(CASE WHEN GroupingForExporting = N'1' THEN [Πλήθος Ταξινομήσεων] ELSE 0 END) AS [PASSENGER CARS],
           SUM(CASE WHEN GroupingForExporting = N'2' AND ISNULL([Μεικτό Βάρος], 0) <= 3500 THEN [Πλήθος Ταξινομήσεων] ELSE 0 END) AS [LCV (GVW<=3500)],
           SUM(CASE WHEN GroupingForExporting = N'2' AND [Μεικτό Βάρος] BETWEEN 3501 AND 8000 THEN [Πλήθος Ταξινομήσεων] ELSE 0 END) AS [MCV (GVW 3501-8000)],
           SUM(CASE WHEN GroupingForExporting = N'2' AND [Μεικτό Βάρος] >= 8001 THEN [Πλήθος Ταξινομήσεων] ELSE 0 END) AS [HCV (GVW>=8001)],
           SUM(CASE WHEN GroupingForExporting = N'3' THEN [Πλήθος Ταξινομήσεων] ELSE 0 END) AS [BUSES],
           SUM(CASE WHEN GroupingForExporting = N'4' THEN [Πλήθος Ταξινομήσεων] ELSE 0 END) AS [CARAVANS],
           SUM([Πλήθος Ταξινομήσεων]) AS TOTAL
    FROM dbo.RegistrationsForReportingView
    WHERE [Ημερομηνία Ταξινόμησης] >= CAST(@DateStartImported AS date)
      AND [Ημερομηνία Ταξινόμησης] <= CAST(@DateEndImported AS date)
    GROUP BY [Ημερομηνία Ταξινόμησης]
    ORDER BY [Ημερομηνία Ταξινόμησης];
END;
GO

-- Allrev rows whose vehicle fields (all but ID and the audit columns) occur more than once.
CREATE OR ALTER PROCEDURE dbo.LocateTheDoublicateRecordsInAllRevSP
AS
BEGIN
    SET NOCOUNT ON;
    SELECT ID,
           ISNULL(COUNTRY, N'') + N'|' + ISNULL(FACTORY, N'') + N'|' + ISNULL(CODE, N'') + N'|' + ISNULL([TYPE], N'')
           + N'|' + ISNULL([TYPE FOR REPORTING], N'') + N'|' + ISNULL(MAKE, N'') + N'|' + ISNULL(MODEL, N'')
           + N'|' + ISNULL([RANGE], N'') + N'|' + ISNULL(CAST(CC AS nvarchar(12)), N'') + N'|' + ISNULL(CAST(GVW AS nvarchar(12)), N'')
           + N'|' + ISNULL(CAST(SEATS AS nvarchar(12)), N'') + N'|' + ISNULL(CAST(DOORS AS nvarchar(12)), N'')
           + N'|' + ISNULL(FUEL, N'') AS VehicleKey
    INTO #K
    FROM dbo.Allrev;

    SELECT VehicleKey INTO #Dup FROM #K GROUP BY VehicleKey HAVING COUNT(*) > 1;

    SELECT a.ID, a.COUNTRY, a.FACTORY, a.CODE, a.[TYPE], a.[TYPE FOR REPORTING], a.MAKE, a.MODEL, a.[RANGE],
           a.CC, a.GVW, a.SEATS, a.DOORS, a.FUEL, a.[4X4], a.[NEW USED], a.[Special Category]
    FROM dbo.Allrev AS a
    INNER JOIN #K AS k ON k.ID = a.ID
    INNER JOIN #Dup AS d ON d.VehicleKey = k.VehicleKey
    ORDER BY k.VehicleKey, a.ID;
END;
GO

-- ===================== Reference rows =====================

-- Vehicle codes of the ministry file. [Type for Reporting] is the code kept after import; M (mixed use) must be
-- decided by the user; K (motorcycles) is neither correlated nor reported.
INSERT INTO dbo.CarCodes (CarCode, TypeRaw, WebCode, NeedToBeCorrelated, CanUserAlterTheCode, TypeAbbrev, [Type for Reporting], GroupingForExporting, TenderRelated)
VALUES (N'E', N'Επιβατικό', N'M1', 1, 0, N'PC', N'E', N'1', 1),
       (N'T', N'Επιβατικό Ταξί', N'M1', 1, 0, N'PC', N'T', N'1', 1),
       (N'X', N'Επιβατικό Εκμίσθωσης', N'M1', 1, 0, N'PC', N'E', N'1', 0),
       (N'F', N'Φορτηγό', N'N1', 1, 0, N'TRUCK', N'F', N'2', 1),
       (N'M', N'Μικτής Χρήσης', N'N1', 1, 1, N'MIXED', NULL, NULL, 0),
       (N'B', N'Λεωφορείο', N'M3', 1, 0, N'BUS', N'B', N'3', 1),
       (N'R', N'Τροχόσπιτο', N'O2', 1, 0, N'CARAVAN', N'R', N'4', 0),
       (N'K', N'Μοτοσυκλέτα', N'', 0, 0, N'MOTO', NULL, NULL, 0);

INSERT INTO dbo.FuelCodes (FuelCode, GreekFuelName, CanUserAlterTheCode, IsRelatedToKWat)
VALUES (N'01', N'Βενζίνη', 0, 0),
       (N'02', N'Πετρέλαιο', 0, 0),
       (N'03', N'Υγραέριο (LPG)', 0, 0),
       (N'04', N'Φυσικό Αέριο (CNG)', 0, 0),
       (N'05', N'Υβριδικό', 1, 0),
       (N'06', N'Ηλεκτρισμός', 0, 1),
       (N'07', N'Υβριδικό Plug-in', 1, 0);

INSERT INTO dbo.SeekingStringsFromwebtao (ID, SeekingString)
VALUES (1, N'0.2.1. Εμπορική ονομασία'),
       (2, N'0.1. Μάρκα'),
       (3, N'0.4. Κατηγορία οχήματος');

INSERT INTO dbo.FuelAlteringRules (ID, KodikosOximatos, WebTypeOfFuel, WebCategoryOfCharging, SeekingStringFromWebCategoryOfCharging, HowManyCharactersFromImportedCategoryCharging, ImportedFuelCode, SettingFuelCode)
VALUES (1, N'E', N'3.2.2.1. Καύσιμο', N'3.4.2. Κατηγορία υβριδικού ηλεκτρικού οχήματος', N'Εξωτερικώς', 10, N'05', N'07');

INSERT INTO dbo.ModelAlteringRulesBasedOnFuel (ID, KodikosOximatos, WebCategoryOfCharging, ImportedFuelCode, AppendToModel, Notes, AddWordToModelWhenEmptyModelFoundResultedIncludeModelAlongMake)
VALUES (1, N'E', N'3.2.1.8. Ονομαστική ισχύς κινητήρα ή 3.3.1.1.1. Μέγιστη καθαρή ισχύς ηλεκτροκινητήρα (KW)', N'06', N'kW',
        N'Electric passenger cars get their kW and the word kW at the end of the model', NULL);

INSERT INTO dbo.DailyTaxEditableFields (ColumnNameInTable, CanBeEdited, SeekingCarTypeCode, SeekingMinistryWord, SeekingFactoryCode, SeekingFuelCode,
                                        SeekingMakeCode, SeekingModelCode, SeekingRangeCode, ForManualSelectionOnlyFirstXCharacters, SeekingInSegmentTable, PreloadDistinctDataTable)
VALUES (N'Make', 1, 2, 3, 3, 1, 0, 1, 1, NULL, 1, 1),
       (N'Model', 1, 2, 3, 3, 1, 1, 0, 1, NULL, 0, 1),
       (N'Range', 1, 2, 3, 3, 1, 1, 1, 0, NULL, 1, 1),
       (N'Κωδικός Καυσίμου', 1, 0, 0, 0, 0, 0, 0, 0, 2, 0, 0),
       (N'Κωδικός Οχήματος', 1, 0, 0, 0, 0, 0, 0, 0, 1, 0, 0);

INSERT INTO dbo.UpdatedFromAllRevCodes (UpdatedFromAllRevCode, Description, UserUpdatedData, DuringImportingNewData, [Κωδικός Οχήματος is altered by CarCode], ChangesFromAllRevImportedToDailyTax)
VALUES (1, N'Συσχέτιση από τον χρήστη και μεταφορά στον AllRev', 1, 0, 0, 0),
       (2, N'Ενημέρωση από τον AllRev κατά την εισαγωγή αρχείου του υπουργείου', 0, 1, 0, 0),
       (3, N'Αλλαγή κωδικού οχήματος βάσει του πίνακα CarCodes', 0, 0, 1, 0),
       (4, N'Μεταφορά αλλαγών Make/Model/Range του AllRev στα δεδομένα ταξινομήσεων', 0, 0, 0, 1);

INSERT INTO dbo.CarRulesCriteriaNamings (ID, CriteriaSelection, Available)
VALUES (1, N'0.2. Τύπος', 1),
       (2, N'0.2. Παραλλαγή', 1),
       (3, N'0.2. Έκδοση', 1),
       (4, N'0.2.1. Εμπορική ονομασία', 1),
       (5, N'3.2.1.8. Ονομαστική ισχύς κινητήρα ή 3.3.1.1.1. Μέγιστη καθαρή ισχύς ηλεκτροκινητήρα (KW)', 1);

INSERT INTO dbo.CarRulesCriteriaCodes (CarCodeCriteria, SearchingDefinition, SearchingCommand)
VALUES (0, N'Ακριβής ταύτιση', N'Exact'),
       (1, N'Ξεκινά με', N'StartsWith'),
       (2, N'Περιέχει', N'Contains');

INSERT INTO dbo.CarRulesAdditionsCharactersCodes (CharacterAdditionCode, Notes, OutputCharacter)
VALUES (1, N'Κενό διάστημα', N' '),
       (2, N'Παύλα (-)', N'-'),
       (3, N'Κάθετος (/)', N'/'),
       (4, N'Χωρίς χαρακτήρα', N'');

INSERT INTO dbo.LocationCodes (AreaCode, [ΠΕΡΙΟΧΗ], Region)
VALUES (1, N'Αττική', N'ATHENS'),
       (2, N'Θεσσαλονίκη', N'SALONICA'),
       (3, N'Ήπειρος', N'EPIRUS'),
       (4, N'Θεσσαλία', N'THESSALY'),
       (5, N'Θράκη', N'THRACE'),
       (6, N'Κρήτη', N'CRETE'),
       (7, N'Μακεδονία', N'MACEDONIA'),
       (8, N'Νησιά Αιγαίου', N'AEGEAN ISL'),
       (9, N'Ιόνια Νησιά', N'IONIAN ISL'),
       (10, N'Πελοπόννησος', N'PELOPONESE'),
       (11, N'Στερεά Ελλάδα', N'CENTRAL GR');

INSERT INTO dbo.CompanyIndividualTable (OwnerCode, OwnerName)
VALUES (N'1', N'Individual'),
       (N'2', N'Company');

INSERT INTO dbo.ConfigTable (WebAddress, ExportPDFDirectory)
VALUES (N'http://127.0.0.1:16004/', N'/tmp/VehicleStats/ExportReports/');

-- The ministry file: the 17 loaded columns in the loader's order, then the two filter columns.
INSERT INTO dbo.RegistrationsRelations (FieldOrder, FieldName, FormattedField)
VALUES (1, N'Region Code', N'Κωδικός Περιοχής'),
       (2, N'Vehicle Category Code', N'Κωδικός Οχήματος'),
       (3, N'Manufacturer Code', N'Κωδικός Εργοστασίου'),
       (4, N'Type Approval Code', N'Κωδικός Τύπου'),
       (5, N'Make', N'Make'),
       (6, N'Model', N'Model'),
       (7, N'Wheelbase', N'Απόσταση αξόνων 1-2'),
       (8, N'Engine Capacity', N'Κυλινδρισμός'),
       (9, N'Gross Vehicle Weight', N'Μεικτό Βάρος'),
       (10, N'Number of Seats', N'Αριθμός Επιβατών'),
       (11, N'Fuel Code', N'Κωδικός Καυσίμου'),
       (12, N'CO2 Emissions', N'Εκπομπές CO2'),
       (13, N'Environmental Directive', N'V9 Περιβαλλοντική Οδηγία'),
       (14, N'Owner Type Code', N'Κωδικός Εταιρείας'),
       (15, N'Number of Doors', N'Πόρτες'),
       (16, N'Registration Date', N'Ημερομηνία Ταξινόμησης'),
       (17, N'Number of Registrations', N'Πλήθος Ταξινομήσεων'),
       (18, N'New or Used Code', N'New or Used Code'),
       (19, N'International Registration Date same as Registration Date', N'International Registration Date same as Registration Date');
GO
