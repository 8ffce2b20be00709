' Installs reporting and data-entry objects in a SQL Server database: four functions send a CREATE
' OR ALTER PROCEDURE batch and one inserts a seed row into ModelAlteringRulesBasedOnFuel. Each
' function opens its own SqlConnection from the connection string it is given and runs its
' statement. It returns True on success, or False with the exception text placed in the ByRef
' Errorlog, and no state is shared between calls. The three report procedures start from the same
' union of DailyTax rows and active TenderTable rows, filtered through CarCodes. The fourth
' procedure looks up or inserts rows in Allrev.
Imports System.Data.SqlClient

''' <summary>
''' Being a Module, its functions are called without an instance, and each receives everything it
''' needs through its parameters.
''' </summary>
Module ThingsToBeAddedModule

    ''' <summary>
    ''' Creates or alters the CreateXLSForGrapphReportSP stored procedure
    ''' in the VehicleStats database. The procedure returns the daily
    ''' registration totals for the given period and grouping, optionally
    ''' split into individual and company owners.
    ''' </summary>
    ''' <param name="connString">Connection string to the VehicleStats database.</param>
    ''' <param name="Errorlog">Receives an error message if an exception occurs.</param>
    ''' <returns>
    ''' True if the stored procedure was created or updated; otherwise False.
    ''' </returns>
    Public Function EnsureCreateXLSForGrapphReportSP(connString As String, ByRef Errorlog As String) As Boolean
        ' Starts as False so that a failure anywhere before the end of the Try block leaves the
        ' method returning False.
        Dim output As Boolean = False

        ' The procedure's first step fills #REPORTING from every DailyTax row plus the TenderTable
        ' rows whose Active is 1. The inner join to CarCodes drops rows whose vehicle code has no
        ' CarCode. The left join to CompanyIndividualTable keeps rows with an unknown owner code
        ' and gives them a NULL Owner. A row survives only if its CarCode is flagged
        ' NeedToBeCorrelated and its vehicle code is one of the [Type for Reporting] values listed
        ' for the requested grouping letter. Both date bounds are inclusive and compared as
        ' datetime, so the time part counts.
        Try
            ' The second step turns counts into rows. The derived table numbers rows of
            ' sys.all_objects from 1 up to the largest count in #REPORTING, and joining on n <=
            ' count repeats each row count times. A row with count 3 matches n = 1, 2, 3 and
            ' becomes three rows, while a count of 0 or NULL matches nothing and disappears. The
            ' numbers run only as high as sys.all_objects has rows, so that row count bounds how
            ' many copies one row can produce.
            Dim fullspDefinition As String = "
                CREATE OR ALTER PROCEDURE [dbo].[CreateXLSForGrapphReportSP]
                    @DateStartImported         AS datetime,
                    @DateEndImported           AS datetime,
                    @GroupingForExporting      AS nvarchar(1),
                    @IndividualAndCompany      AS bit
                AS
                BEGIN
                    SET NOCOUNT ON;

                    SELECT
                        DAILYANDTENDER.[Ημερομηνία Ταξινόμησης],
                        DAILYANDTENDER.[Πλήθος Ταξινομήσεων],
                        CarCodesDT.[TypeAbbrev] AS [Type],
                        CompanyIndividualTableDT.[OwnerName] AS [Owner]
                    INTO #REPORTING
                    FROM 
                    (
                        SELECT 
                            DailyTaxDT.[Κωδικός Οχήματος],
                            DailyTaxDT.[Κωδικός Εταιρείας],
                            DailyTaxDT.[Ημερομηνία Ταξινόμησης],
                            DailyTaxDT.[Πλήθος Ταξινομήσεων]
                        FROM [VehicleStats].[dbo].[DailyTax] AS DailyTaxDT

                        UNION ALL

                        SELECT 
                            TenderTable.[Κωδικός Οχήματος],
                            TenderTable.[Κωδικός Εταιρείας],
                            TenderTable.[Ημερομηνία Ταξινόμησης],
                            TenderTable.[Πλήθος Ταξινομήσεων]
                        FROM [VehicleStats].[dbo].[TenderTable] TenderTable
                        WHERE TenderTable.[Active] = 1
                    ) DAILYANDTENDER
                    INNER JOIN [VehicleStats].[dbo].[CarCodes] AS CarCodesDT
                        ON DAILYANDTENDER.[Κωδικός Οχήματος] = CarCodesDT.[CarCode]
                    LEFT JOIN [VehicleStats].[dbo].[CompanyIndividualTable] AS CompanyIndividualTableDT
                        ON DAILYANDTENDER.[Κωδικός Εταιρείας] = CompanyIndividualTableDT.[OwnerCode]
                    WHERE CarCodesDT.[NeedToBeCorrelated] = 1
                      AND DAILYANDTENDER.[Κωδικός Οχήματος] IN
                        (
                            SELECT DISTINCT [Type for Reporting]
                            FROM [VehicleStats].[dbo].[CarCodes]
                            WHERE [GroupingForExporting] = @GroupingForExporting
                              AND [NeedToBeCorrelated] = 1
                        )
                      AND DAILYANDTENDER.[Ημερομηνία Ταξινόμησης] >= @DateStartImported
                      AND DAILYANDTENDER.[Ημερομηνία Ταξινόμησης] <= @DateEndImported;


                    SELECT
                        t.[Ημερομηνία Ταξινόμησης] AS [Registrationdate],
                        t.[Type],
                        t.[Owner]
                    INTO #PROFINAL
                    FROM #REPORTING AS t
                    JOIN (
                            SELECT TOP (
                                SELECT ISNULL(MAX([Πλήθος Ταξινομήσεων]), 0) 
                                FROM #REPORTING
                            )
                            ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS n
                            FROM sys.all_objects
                         ) AS Num
                        ON Num.n <= t.[Πλήθος Ταξινομήσεων]
                    ORDER BY 
                        t.[Ημερομηνία Ταξινόμησης],
                        t.[Type];


                    IF @IndividualAndCompany = 0
                    BEGIN
                        SELECT 
                            X.RegistrationDate,
                            X.IndividualCount + X.CompanyCount AS TotalSum
                        FROM
                        (
                            SELECT
                                CONVERT(date, Registrationdate) AS RegistrationDate,
                                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Individual' THEN 1 END) AS IndividualCount,
                                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Company'    THEN 1 END) AS CompanyCount
                            FROM #PROFINAL
                            GROUP BY CONVERT(date, Registrationdate)
                        ) AS X
                        ORDER BY X.RegistrationDate;
                    END
                    ELSE
                    BEGIN
                        SELECT 
                            X.RegistrationDate,
                            X.IndividualCount + X.CompanyCount AS TotalSum,
                            X.IndividualCount,
                            X.CompanyCount
                        FROM
                        (
                            SELECT
                                CONVERT(date, Registrationdate) AS RegistrationDate,
                                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Individual' THEN 1 END) AS IndividualCount,
                                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Company'    THEN 1 END) AS CompanyCount
                            FROM #PROFINAL
                            GROUP BY CONVERT(date, Registrationdate)
                        ) AS X
                        ORDER BY X.RegistrationDate;
                    END
                END;
                "

            ' In the installed procedure the expanded rows are grouped by calendar day and counted
            ' by trimmed owner name. Only 'Individual' and 'Company' are counted, so a NULL or
            ' other owner adds to neither count nor to TotalSum: a day with two Individual, one
            ' Company and one NULL-owner row gives TotalSum 3. Days with no rows produce no output
            ' row. @IndividualAndCompany = 0 yields two columns; 1, and also NULL because the IF
            ' test is then not true, yields the four-column form.
            Using conn As New SqlConnection(connString)
                conn.Open()
                ' CREATE OR ALTER PROCEDURE has to be the only statement in its batch, which is
                ' why the whole definition goes out as one command text. The server compiles and
                ' stores it without running it, under the default 30-second command timeout.
                Using cmd As New SqlCommand(fullspDefinition, conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' Reached only after the server accepted the definition.
            output = True

        Catch ex As Exception
            ' Only the exception message is kept; Errorlog is not touched on success, so a caller
            ' reusing the variable should clear it first.
            Errorlog = ex.Message
            output = False
        End Try

        Return output
    End Function

    ''' <summary>
    ''' Creates or alters the CreateXLSForGrapphWithLocationCodesReportSP stored procedure in the VehicleStats database.
    ''' </summary>
    ''' <param name="connString">The connection string for the database.</param>
    ''' <param name="Errorlog">Receives an error message if an exception occurs during the process.</param>
    ''' <returns>True if the stored procedure is successfully created or updated, False if an error occurs.</returns>
    Public Function EnsureCreateXLSForGrapphWithLocationCodesReportSP(connString As String, ByRef Errorlog As String) As Boolean
        Dim output As Boolean = False

        ' The procedure builds #REPORTING and #PROFINAL as the owner report does, except that it
        ' carries the area name from a left join to LocationCodes on the area code, so a row with
        ' an unknown area keeps a NULL State. It then counts only rows of Type 'PC' and pivots
        ' them: one output row per calendar day and one column per area, each cell holding that
        ' day's PC registrations in that area.
        Try
            ' The column list is built from the data. STRING_AGG joins the QUOTENAME-bracketed
            ' area names, ordered by their total PC count with the largest first, and the brackets
            ' let names with spaces still form valid identifiers. With PC totals of 5 for area A
            ' and 2 for area B the list is [A],[B], and the pivot has those two columns after
            ' Registrationdate. STRING_AGG skips NULL names, so rows without an area get no
            ' column.
            Dim fullspDefinition As String = "
                                CREATE OR ALTER PROCEDURE [dbo].[CreateXLSForGrapphWithLocationCodesReportSP]
                                    @DateStartImported      AS datetime,
                                    @DateEndImported        AS datetime,
                                    @GroupingForExporting   AS nvarchar(1)
                                AS
                                BEGIN
                                    SET NOCOUNT ON;

                                    SELECT
                                        DAILYANDTENDER.[Ημερομηνία Ταξινόμησης],
                                        DAILYANDTENDER.[Πλήθος Ταξινομήσεων],
                                        CarCodesDT.[TypeAbbrev] AS [Type],
                                        LocationCodesDT.[ΠΕΡΙΟΧΗ] AS [State]
                                    INTO #REPORTING
                                    FROM 
                                    (
                                        SELECT 
                                            DailyTaxDT.[Κωδικός Οχήματος],
                                            DailyTaxDT.[Ημερομηνία Ταξινόμησης],
                                            DailyTaxDT.[Πλήθος Ταξινομήσεων],
                                            DailyTaxDT.[Κωδικός Περιοχής]
                                        FROM [VehicleStats].[dbo].[DailyTax] AS DailyTaxDT

                                        UNION ALL

                                        SELECT 
                                            TenderTable.[Κωδικός Οχήματος],
                                            TenderTable.[Ημερομηνία Ταξινόμησης],
                                            TenderTable.[Πλήθος Ταξινομήσεων],
                                            TenderTable.[Κωδικός Περιοχής]
                                        FROM [VehicleStats].[dbo].[TenderTable] TenderTable
                                        WHERE TenderTable.[Active] = 1
                                    ) DAILYANDTENDER
                                    INNER JOIN [VehicleStats].[dbo].[CarCodes] AS CarCodesDT
                                        ON DAILYANDTENDER.[Κωδικός Οχήματος] = CarCodesDT.[CarCode]
                                    LEFT JOIN [VehicleStats].[dbo].[LocationCodes] AS LocationCodesDT
                                        ON DAILYANDTENDER.[Κωδικός Περιοχής] = LocationCodesDT.[AreaCode]
                                    WHERE CarCodesDT.[NeedToBeCorrelated] = 1
                                      AND DAILYANDTENDER.[Κωδικός Οχήματος] IN
                                            (SELECT DISTINCT [Type for Reporting]
                                             FROM [VehicleStats].[dbo].[CarCodes]
                                             WHERE [GroupingForExporting] = @GroupingForExporting
                                               AND [NeedToBeCorrelated] = 1)
                                      AND DAILYANDTENDER.[Ημερομηνία Ταξινόμησης] >= @DateStartImported
                                      AND DAILYANDTENDER.[Ημερομηνία Ταξινόμησης] <= @DateEndImported;


                                    SELECT
                                        t.[Ημερομηνία Ταξινόμησης] AS [Registrationdate],
                                        t.[Type],
                                        t.[State]
                                    INTO #PROFINAL
                                    FROM #REPORTING AS t
                                    JOIN (
                                            SELECT TOP (
                                                SELECT ISNULL(MAX([Πλήθος Ταξινομήσεων]), 0) 
                                                FROM #REPORTING
                                            )
                                            ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS n
                                            FROM sys.all_objects
                                         ) AS Num
                                        ON Num.n <= t.[Πλήθος Ταξινομήσεων]
                                    ORDER BY 
                                        t.[Ημερομηνία Ταξινόμησης],
                                        t.[Type];


                                    DECLARE @cols NVARCHAR(MAX);
                                    DECLARE @sql  NVARCHAR(MAX);

                                    SELECT 
                                        @cols = STRING_AGG(QUOTENAME(State), ',')
                                                WITHIN GROUP (ORDER BY TotalCount DESC)
                                    FROM (
                                        SELECT State, COUNT(*) AS TotalCount
                                        FROM #PROFINAL
                                        WHERE [Type] = 'PC'
                                        GROUP BY State
                                    ) AS s;

                                    SET @sql = N'
                                    SELECT Registrationdate, ' + @cols + '
                                    FROM (
                                        SELECT 
                                            CONVERT(date, Registrationdate) AS Registrationdate,
                                            State
                                        FROM #PROFINAL
                                        WHERE [Type] = ''PC''
                                    ) AS src
                                    PIVOT (
                                        COUNT(State) FOR State IN (' + @cols + ')
                                    ) AS p
                                    ORDER BY Registrationdate;
                                    ';

                                    IF @cols IS NULL
                                        SELECT CAST(NULL AS date) AS Registrationdate WHERE 1 = 0;
                                    ELSE
                                        EXEC (@sql);
                                END;
                                "

            ' Inside the stored text, PC in the dynamic SQL is written with doubled quotes because
            ' it sits inside the N'...' literal. The statement run by EXEC can read #PROFINAL
            ' because a temporary table created by the procedure is visible to batches it
            ' executes. When there are no PC rows, @cols is NULL, so the concatenated @sql would
            ' be NULL too. The procedure then returns an empty result with only a date-typed
            ' Registrationdate column.
            Using conn As New SqlConnection(connString)
                conn.Open()
                Using cmd As New SqlCommand(fullspDefinition, conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            output = True

        Catch ex As Exception
            ' Same convention as the owner report: only the message is stored, and Errorlog is
            ' left as passed in on success.
            Errorlog = ex.Message
            output = False
        End Try

        Return output
    End Function

    ''' <summary>
    ''' Inserts the default record with ID 4 and hardcoded values into the
    ''' ModelAlteringRulesBasedOnFuel table if no record with that ID exists.
    ''' </summary>
    ''' <param name="connString">The SQL connection string.</param>
    ''' <param name="Errorlog">Receives an error message if an exception occurs during the process.</param>
    ''' <returns>True if the operation completes successfully, False if any error occurs.</returns>
    Public Function ResetModelAlteringRulesBasedOnFuelTable(connString As String, ByRef Errorlog As String) As Boolean
        Dim output As Boolean = False
        ' Cleared up front, so a True result always comes with an empty Errorlog, unlike the other
        ' functions here, which leave it as passed in.
        Errorlog = ""

        Try
            ' The outer Try only sees failures outside the transaction block, such as opening the
            ' connection or starting the transaction; everything after BeginTransaction is handled
            ' by the inner Try.
            Using conn As New SqlConnection(connString)
                conn.Open()

                ' The existence check and the insert share one transaction. Each command is given
                ' trans explicitly because ADO.NET refuses to run a command on a connection with a
                ' pending local transaction unless the command is enlisted in it.
                Using trans As SqlTransaction = conn.BeginTransaction()
                    Try
                        ' Only the ID is checked: a row with ID 4 that already exists keeps
                        ' whatever values it holds, and nothing is updated or deleted.
                        Dim checksql As String = "SELECT 1 FROM [VehicleStats].[dbo].[ModelAlteringRulesBasedOnFuel] WHERE [ID] = 4;"
                        Dim exists As Boolean = False
                        Using checkcmd As New SqlCommand(checksql, conn, trans)
                            ' A timeout of 0 means no limit: the command waits as long as the
                            ' server takes.
                            checkcmd.CommandTimeout = 0
                            Dim res = checkcmd.ExecuteScalar()
                            ' ExecuteScalar returns Nothing when the query yields no row, and
                            ' SELECT 1 never yields NULL, so any returned value means ID 4 is
                            ' present.
                            exists = res IsNot Nothing
                        End Using
                        If Not exists Then
                            ' The ID is supplied by the statement as the value 4 rather than
                            ' generated by the server.
                            Dim insertsql As String = "INSERT INTO [VehicleStats].[dbo].[ModelAlteringRulesBasedOnFuel]
                                                      ([ID],[KodikosOximatos],[WebCategoryOfCharging],[ImportedFuelCode],[AppendToModel],[Notes])
                                                      VALUES
                                                      (@ID, @KodikosOximatos, @WebCategoryOfCharging, @ImportedFuelCode, @AppendToModel, @Notes);"
                            Using inscmd As New SqlCommand(insertsql, conn, trans)
                                inscmd.CommandTimeout = 0
                                ' Each parameter carries an explicit SQL type and declared length,
                                ' which is what the server sees as the parameter's type.
                                inscmd.Parameters.Add("@ID", SqlDbType.Int).Value = 4
                                inscmd.Parameters.Add("@KodikosOximatos", SqlDbType.NVarChar, 5).Value = "T"
                                inscmd.Parameters.Add("@WebCategoryOfCharging", SqlDbType.NVarChar, 250).Value = "3.2.1.8. Ονομαστική ισχύς κινητήρα ή 3.3.1.1.1. Μέγιστη καθαρή ισχύς ηλεκτροκινητήρα (KW)"
                                inscmd.Parameters.Add("@ImportedFuelCode", SqlDbType.NVarChar, 10).Value = "06"
                                inscmd.Parameters.Add("@AppendToModel", SqlDbType.NVarChar, 50).Value = "kW"
                                ' Declared as NChar, so this value is sent as a fixed-length
                                ' nchar(100) parameter.
                                inscmd.Parameters.Add("@Notes", SqlDbType.NChar, 100).Value = "All Records should have kW world at AppendToModel"
                                inscmd.ExecuteNonQuery()
                            End Using
                        End If

                        ' Reached on both paths: when the row already existed, the commit ends a
                        ' transaction that changed nothing, and the method still returns True.
                        trans.Commit()
                        output = True
                    Catch ex As Exception
                        ' Rollback is wrapped in its own Try so that a failure while rolling back,
                        ' for example on a broken connection, cannot replace the exception that
                        ' caused it; the empty Catch drops that second error.
                        Try
                            trans.Rollback()
                        Catch
                        End Try
                        ' The caller sees this inner exception's message; errors raised inside the
                        ' transaction block never reach the outer Catch.
                        Errorlog = ex.Message
                        output = False
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Errorlog = ex.Message
            output = False
        End Try

        ' False comes back with Errorlog set whenever either Catch ran.
        Return output
    End Function

    ''' <summary>
    ''' Creates or alters the stored procedure [dbo].[InsertDataFromDailyTaxToAllRevsSP]
    ''' in the VehicleStats database.
    ''' The procedure validates TYPE_FOR_REPORTING (must exist as CarCode in CarCodes table),
    ''' inserts a new row into Allrev if no row with the same values exists (ignoring ID),
    ''' otherwise returns the existing ID.
    ''' </summary>
    ''' <param name="connString">Connection string to the VehicleStats database.</param>
    ''' <param name="Errorlog">Receives an error message if exceptions occur during SP creation.</param>
    ''' <returns>True if the stored procedure was created or updated; otherwise False.</returns>
    Public Function EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP(connString As String, ByRef Errorlog As String) As Boolean
        Dim output As Boolean = False

        ' The lookup of [Type for Reporting] only gates the insert: the value stored in [TYPE FOR
        ' REPORTING] is the @TYPE_FOR_REPORTING argument itself, not the value read from CarCodes.
        ' If several CarCodes rows share that CarCode, or several Allrev rows match every compared
        ' field, the variable assignment keeps one of them with no defined order.
        Try
            ' The duplicate check compares every field so that a NULL parameter matches a NULL
            ' column. [4X4] and [NEW USED] are not compared,
            ' so a row that differs only in those returns the existing ID. Return -1 (with NewID
            ' -1) means @TYPE_FOR_REPORTING is not a CarCode, or that CarCode's [Type for
            ' Reporting] is NULL; a NULL argument also ends here. Return 0 means NewID holds an
            ' existing or a new ID. Return -2 yields an ErrorNumber/ErrorMessage result set
            ' instead of NewID, so callers must check the return value before reading the columns.
            ' The new ID is MAX(ID) + 1: with a highest ID of 41 the row gets 42, and with an
            ' empty table it gets 1. The closing UPDATE marks every row whose [TYPE FOR REPORTING]
            ' is 'T' as TAXI, not only the inserted one.
            Dim fullspDefinition As String = "
                                CREATE OR ALTER PROCEDURE [dbo].[InsertDataFromDailyTaxToAllRevsSP]
                                    @COUNTRY NVARCHAR(50) = NULL,
                                    @FACTORY NVARCHAR(100) = NULL,
                                    @CODE NVARCHAR(50) = NULL,
                                    @TYPE NVARCHAR(5) = NULL,
                                    @TYPE_FOR_REPORTING NVARCHAR(5) = NULL,
                                    @MAKE NVARCHAR(100) = NULL,
                                    @MODEL NVARCHAR(100) = NULL,
                                    @RANGE NVARCHAR(100) = NULL,
                                    @CC INT = NULL,
                                    @GVW INT = NULL,
                                    @SEATS INT = NULL,
                                    @DOORS INT = NULL,
                                    @V4x4 NVARCHAR(100) = NULL,
                                    @FUEL NVARCHAR(50) = NULL,
                                    @NewUSED NVARCHAR(50) = NULL
                                AS
                                BEGIN
                                    SET NOCOUNT ON;

                                    DECLARE @ExistingID INT;
                                    DECLARE @NewID INT;
                                    DECLARE @TYPE_FOR_REPORTINGFromCarCodes NVARCHAR(50);

                                    BEGIN TRY
                                        BEGIN TRANSACTION;

                                        -- Validate TYPE_FOR_REPORTING (ensure the given value exists as CarCode)
                                        SELECT @TYPE_FOR_REPORTINGFromCarCodes = [Type for Reporting]
                                        FROM [VehicleStats].[dbo].[CarCodes]
                                        WHERE [CarCode] = @TYPE_FOR_REPORTING;

                                        IF @TYPE_FOR_REPORTINGFromCarCodes IS NULL
                                        BEGIN
                                            ROLLBACK TRANSACTION;
                                            SELECT CAST(-1 AS INT) AS NewID;
                                            RETURN -1;
                                        END;

                                        -------------------------------------------------------
                                        -- 1) Check if a record with same unique fields exists
                                        -------------------------------------------------------
                                        SELECT @ExistingID = ID
                                        FROM dbo.Allrev
                                        WHERE EXISTS (
                                            SELECT COUNTRY, FACTORY, CODE, [TYPE], [TYPE FOR REPORTING], MAKE, MODEL, [RANGE], CC, GVW, SEATS, DOORS, FUEL
                                            INTERSECT
                                            SELECT @COUNTRY, @FACTORY, @CODE, @TYPE, @TYPE_FOR_REPORTING, @MAKE, @MODEL, @RANGE, @CC, @GVW, @SEATS, @DOORS, @FUEL
                                        );

                                        -------------------------------------------------------
                                        -- If record exists → return existing ID
                                        -------------------------------------------------------
                                        IF @ExistingID IS NOT NULL
                                        BEGIN
                                            COMMIT TRANSACTION;
                                            SELECT @ExistingID AS NewID;
                                            RETURN 0;
                                        END;

                                        -------------------------------------------------------
                                        -- 2) Insert new row and return new ID
                                        -------------------------------------------------------
                                        SELECT @NewID = ISNULL(MAX(ID), 0) + 1
                                        FROM dbo.Allrev;

                                        INSERT INTO dbo.Allrev
                                        (
                                            ID,
                                            COUNTRY,
                                            FACTORY,
                                            CODE,
                                            [TYPE],
                                            [TYPE FOR REPORTING],
                                            MAKE,
                                            MODEL,
                                            [RANGE],
                                            CC,
                                            GVW,
                                            SEATS,
                                            DOORS,
                                            FUEL,
                                            [4X4],
                                            [NEW USED]
                                        )
                                        VALUES
                                        (
                                            @NewID,
                                            @COUNTRY,
                                            @FACTORY,
                                            @CODE,
                                            @TYPE,
                                            @TYPE_FOR_REPORTING,
                                            @MAKE,
                                            @MODEL,
                                            @RANGE,
                                            @CC,
                                            @GVW,
                                            @SEATS,
                                            @DOORS,
                                            @FUEL,
                                            @V4x4,
                                            @NewUSED
                                        );

                                        UPDATE dbo.Allrev
                                        SET [Special Category] = 'TAXI'
                                        WHERE [TYPE FOR REPORTING] = 'T';

                                        COMMIT TRANSACTION;

                                        SELECT @NewID AS NewID;
                                        RETURN 0;

                                    END TRY
                                    BEGIN CATCH
                                        IF @@TRANCOUNT > 0
                                            ROLLBACK TRANSACTION;

                                        SELECT
                                            ERROR_NUMBER() AS ErrorNumber,
                                            ERROR_MESSAGE() AS ErrorMessage;

                                        RETURN -2;
                                    END CATCH;
                                END;
                                "
            ' ROLLBACK TRANSACTION inside the procedure undoes every open level. If a caller runs
            ' it inside its own transaction, the -1 and error paths therefore also roll back the
            ' caller's work, while COMMIT only lowers @@TRANCOUNT by one in that case.
            Using conn As New SqlConnection(connString)
                conn.Open()
                Using cmd As New SqlCommand(fullspDefinition, conn)
                    ' Allows up to 120 seconds for the server to compile and store the definition,
                    ' instead of the default 30.
                    cmd.CommandTimeout = 120
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            output = True
        Catch ex As Exception
            ' Unlike the other functions, the full ToString text is stored, which includes the
            ' exception type, stack trace and any inner exception, not only the message.
            Errorlog = ex.ToString()
            output = False
        End Try

        Return output
    End Function


    ''' <summary>
    ''' Creates or alters the CreateXLSForGrapphReportSP stored procedure
    ''' in the VehicleStats database with the V2 logic.
    ''' V2 adds optional GVW range filtering.
    ''' </summary>
    ''' <param name="connString">Connection string to the VehicleStats database.</param>
    ''' <param name="Errorlog">Receives an error message if an exception occurs.</param>
    ''' <returns>True if the stored procedure is successfully created or updated, False otherwise.</returns>
    Public Function EnsureCreateXLSForGrapphReportSPV2(connString As String, ByRef Errorlog As String) As Boolean
        Dim output As Boolean = False

        ' Apart from the weight column added to both halves of the union and the weight filter,
        ' the procedure follows the first version step for step: each row is expanded by its
        ' count, then per-day Individual and Company totals are chosen by @IndividualAndCompany.
        ' The expansion no longer sorts #PROFINAL, which leaves the output unchanged because the
        ' final SELECT orders by date.
        Try
            ' This redefines the same [dbo].[CreateXLSForGrapphReportSP] that
            ' EnsureCreateXLSForGrapphReportSP installs, so whichever of the two methods runs last
            ' decides the procedure's definition. The two new parameters default to NULL, so
            ' callers that pass only the first four still get the unfiltered result. GVW filter:
            ' a NULL bound leaves that side open, so with both NULL every weight passes. The bounds
            ' are inclusive: with 3500 and 7500, weights of exactly 3500 and 7500 are kept. Unlike
            ' the first version, table names here have no database prefix, so they resolve in the
            ' connection's current database.
            Dim spDefinition As String =
"
CREATE OR ALTER PROCEDURE [dbo].[CreateXLSForGrapphReportSP]
    @DateStartImported         AS datetime,
    @DateEndImported           AS datetime,
    @GroupingForExporting      AS nvarchar(1),
    @IndividualAndCompany      AS bit,
    @GVWlow                    AS int = NULL,
    @GVWhigh                   AS int = NULL
AS
BEGIN
    SET NOCOUNT ON;

    SELECT
        DAILYANDTENDER.[Ημερομηνία Ταξινόμησης],
        DAILYANDTENDER.[Πλήθος Ταξινομήσεων],
        CarCodesDT.[TypeAbbrev] AS [Type],
        CompanyIndividualTableDT.[OwnerName] AS [Owner]
    INTO #REPORTING
    FROM
    (
        SELECT
            d.[Κωδικός Οχήματος],
            d.[Κωδικός Εταιρείας],
            d.[Ημερομηνία Ταξινόμησης],
            d.[Πλήθος Ταξινομήσεων],
            d.[Μεικτό Βάρος]
        FROM dbo.[DailyTax] AS d

        UNION ALL

        SELECT
            t.[Κωδικός Οχήματος],
            t.[Κωδικός Εταιρείας],
            t.[Ημερομηνία Ταξινόμησης],
            t.[Πλήθος Ταξινομήσεων],
            t.[Μεικτό Βάρος]
        FROM dbo.[TenderTable] AS t
        WHERE t.[Active] = 1
    ) AS DAILYANDTENDER
    INNER JOIN dbo.[CarCodes] AS CarCodesDT
        ON DAILYANDTENDER.[Κωδικός Οχήματος] = CarCodesDT.[CarCode]
    LEFT JOIN dbo.[CompanyIndividualTable] AS CompanyIndividualTableDT
        ON DAILYANDTENDER.[Κωδικός Εταιρείας] = CompanyIndividualTableDT.[OwnerCode]
    WHERE CarCodesDT.[NeedToBeCorrelated] = 1
      AND DAILYANDTENDER.[Κωδικός Οχήματος] IN
      (
          SELECT DISTINCT [Type for Reporting]
          FROM dbo.[CarCodes]
          WHERE [GroupingForExporting] = @GroupingForExporting
            AND [NeedToBeCorrelated] = 1
      )
      AND DAILYANDTENDER.[Ημερομηνία Ταξινόμησης] >= @DateStartImported
      AND DAILYANDTENDER.[Ημερομηνία Ταξινόμησης] <= @DateEndImported
      AND
      (
          (@GVWlow IS NULL OR DAILYANDTENDER.[Μεικτό Βάρος] >= @GVWlow)
          AND
          (@GVWhigh IS NULL OR DAILYANDTENDER.[Μεικτό Βάρος] <= @GVWhigh)
      );

    SELECT
        t.[Ημερομηνία Ταξινόμησης] AS [Registrationdate],
        t.[Type],
        t.[Owner]
    INTO #PROFINAL
    FROM #REPORTING AS t
    JOIN
    (
        SELECT TOP (SELECT ISNULL(MAX([Πλήθος Ταξινομήσεων]), 0) FROM #REPORTING)
            ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS n
        FROM sys.all_objects
    ) AS Num
        ON Num.n <= t.[Πλήθος Ταξινομήσεων];

    IF @IndividualAndCompany = 0
    BEGIN
        SELECT
            X.RegistrationDate,
            X.IndividualCount + X.CompanyCount AS TotalSum
        FROM
        (
            SELECT
                CONVERT(date, Registrationdate) AS RegistrationDate,
                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Individual' THEN 1 END) AS IndividualCount,
                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Company'    THEN 1 END) AS CompanyCount
            FROM #PROFINAL
            GROUP BY CONVERT(date, Registrationdate)
        ) AS X
        ORDER BY X.RegistrationDate;
    END
    ELSE
    BEGIN
        SELECT
            X.RegistrationDate,
            X.IndividualCount + X.CompanyCount AS TotalSum,
            X.IndividualCount,
            X.CompanyCount
        FROM
        (
            SELECT
                CONVERT(date, Registrationdate) AS RegistrationDate,
                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Individual' THEN 1 END) AS IndividualCount,
                COUNT(CASE WHEN LTRIM(RTRIM([Owner])) = 'Company'    THEN 1 END) AS CompanyCount
            FROM #PROFINAL
            GROUP BY CONVERT(date, Registrationdate)
        ) AS X
        ORDER BY X.RegistrationDate;
    END
END;
"

            ' A row whose weight is NULL passes only when both bounds are NULL, since a comparison
            ' with NULL is never true. Bounds given in reverse, such as low 7500 and high 3500,
            ' let no row through, and the result set is empty.
            Using conn As New SqlConnection(connString)
                conn.Open()
                Using cmd As New SqlCommand(spDefinition, conn)
                    ' Text is already the default CommandType, and a CommandTimeout of 0 lets the
                    ' definition take as long as the server needs.
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = 0
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            output = True

        Catch ex As Exception
            ' Only the message is stored; on success Errorlog keeps whatever the caller passed in.
            Errorlog = ex.Message
            output = False
        End Try

        Return output
    End Function




End Module
