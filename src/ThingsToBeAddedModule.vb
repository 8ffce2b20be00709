Imports System.Data.SqlClient
Imports Microsoft.Win32



''' <summary>
''' Every function here can run again safely: CREATE OR ALTER replaces a procedure that already
''' exists, and the seed insert skips a row that is already there.
''' </summary>
Module ThingsToBeAddedModule


    ''' <summary>
    ''' Returns True once the server accepts the procedure definition. On failure it returns False
    ''' with only the exception message in Errorlog; on success Errorlog keeps whatever the caller
    ''' passed in.
    ''' </summary>
    Public Function EnsureCreateXLSForGrapphReportSP(ByVal connString As String, ByRef Errorlog As String) As Boolean

        ' Result flag for the caller. It becomes True only after ExecuteNonQuery returns, so a
        ' failure while opening the connection or while the server stores the definition leaves it
        ' False.
        Dim Created As Boolean = False

        ' The procedure defined below reads DailyTax rows together with the active TenderTable
        ' rows. It keeps a row only when its vehicle code is flagged NeedToBeCorrelated and is one
        ' of the [Type for Reporting] values of CarCodes rows in the requested grouping. It also
        ' keeps only dates between the two parameters, with both ends inclusive. Because the
        ' parameters are datetime, an end value at midnight includes only rows stamped exactly at
        ' that instant on the last day.
        Try
            ' The join to the numbered rows repeats each #REPORTING row once per registration. A
            ' row with a count of 3 becomes 3 rows in #PROFINAL, so COUNT per date adds back up to
            ' the original totals.
            Dim sqlText As String =
                            "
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
                        FROM [DailyTax] AS DailyTaxDT

                        UNION ALL

                        SELECT 
                            TenderTable.[Κωδικός Οχήματος],
                            TenderTable.[Κωδικός Εταιρείας],
                            TenderTable.[Ημερομηνία Ταξινόμησης],
                            TenderTable.[Πλήθος Ταξινομήσεων]
                        FROM [TenderTable] TenderTable
                        WHERE TenderTable.[Active] = 1
                    ) DAILYANDTENDER
                    INNER JOIN [CarCodes] AS CarCodesDT
                        ON DAILYANDTENDER.[Κωδικός Οχήματος] = CarCodesDT.[CarCode]
                    LEFT JOIN [CompanyIndividualTable] AS CompanyIndividualTableDT
                        ON DAILYANDTENDER.[Κωδικός Εταιρείας] = CompanyIndividualTableDT.[OwnerCode]
                    WHERE CarCodesDT.[NeedToBeCorrelated] = 1
                      AND DAILYANDTENDER.[Κωδικός Οχήματος] IN
                        (
                            SELECT DISTINCT [Type for Reporting]
                            FROM [CarCodes]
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

            ' Inside the procedure, the numbers run from 1 up to the largest count in #REPORTING
            ' and come from the row numbers of sys.all_objects. An empty #REPORTING gives TOP (0),
            ' so #PROFINAL is empty and either branch returns a result set with no rows.
            Using sqlconn As SqlClient.SqlConnection = New SqlClient.SqlConnection(connString)
                ' If connString is malformed or the server cannot be reached, Open throws and the
                ' Catch below records only the message. The Using block closes the connection on
                ' both paths.
                sqlconn.Open()
                ' Executing the text only stores the procedure; no report data is read here. When
                ' it runs, the procedure returns two columns (RegistrationDate, TotalSum) if
                ' @IndividualAndCompany is 0 and four columns otherwise. It groups by
                ' CONVERT(date, ...), so all times within one day fall into a single row.
                Using sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, sqlconn)
                    ' CREATE OR ALTER must be the only statement in its batch, so the string holds
                    ' just the procedure definition. It also needs SQL Server 2016 SP1 or later.
                    sqlCommand.ExecuteNonQuery()
                End Using
            End Using
            ' TotalSum counts only owners whose trimmed name is exactly 'Individual' or 'Company'.
            ' Example: a date with two Individual rows, one Company row and one row whose owner
            ' code found no match (NULL Owner) gives IndividualCount 2, CompanyCount 1 and
            ' TotalSum 3.
            Created = True
        Catch ex As Exception
            ' A server error raised while storing the definition arrives as an exception here, and
            ' only its message text is kept.
            Errorlog = ex.Message
            Created = False
        End Try

        ' The ORDER BY on the SELECT INTO that fills #PROFINAL does not fix the order of the
        ' stored rows. The output order comes from the final ORDER BY on RegistrationDate.
        Return Created

    End Function


    ''' <summary>
    ''' Creates or replaces the procedure that returns daily PC registrations pivoted into one
    ''' column per region. Returns False with the exception message in Errorlog on failure.
    ''' </summary>
    Public Function EnsureCreateXLSForGrapphWithLocationCodesReportSP(ByVal connString As String, ByRef Errorlog As String) As Boolean

        ' Same success flag as the owner report: True only once the definition is stored without
        ' an exception.
        Dim Created As Boolean = False

        ' Rows are filtered by the same vehicle-code, grouping and inclusive date rules as the
        ' owner report. Here the LEFT JOIN goes to LocationCodes by area code instead of the owner
        ' table, so a row whose area code has no match carries a NULL State.
        Try
            ' The pivot columns are the region names of PC rows, ordered by total count with the
            ' busiest region first. A region with no PC rows in the date range gets no column.
            Dim sqlText As String =
                                "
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
                                        FROM [DailyTax] AS DailyTaxDT

                                        UNION ALL

                                        SELECT 
                                            TenderTable.[Κωδικός Οχήματος],
                                            TenderTable.[Ημερομηνία Ταξινόμησης],
                                            TenderTable.[Πλήθος Ταξινομήσεων],
                                            TenderTable.[Κωδικός Περιοχής]
                                        FROM [TenderTable] TenderTable
                                        WHERE TenderTable.[Active] = 1
                                    ) DAILYANDTENDER
                                    INNER JOIN [CarCodes] AS CarCodesDT
                                        ON DAILYANDTENDER.[Κωδικός Οχήματος] = CarCodesDT.[CarCode]
                                    LEFT JOIN [LocationCodes] AS LocationCodesDT
                                        ON DAILYANDTENDER.[Κωδικός Περιοχής] = LocationCodesDT.[AreaCode]
                                    WHERE CarCodesDT.[NeedToBeCorrelated] = 1
                                      AND DAILYANDTENDER.[Κωδικός Οχήματος] IN
                                            (SELECT DISTINCT [Type for Reporting]
                                             FROM [CarCodes]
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

                                    IF @cols IS NULL
                                    BEGIN
                                        SELECT CAST(NULL AS date) AS Registrationdate WHERE 1 = 0;
                                        RETURN;
                                    END;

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

                                    EXEC (@sql);
                                END;
                                "

            ' The procedure builds its column list from PC rows only. QUOTENAME returns NULL for a
            ' NULL State and STRING_AGG skips NULL values, so rows with an unmatched area code add
            ' no column. QUOTENAME brackets each region name, which lets names containing spaces
            ' or non-Latin letters stand as column identifiers in the dynamic SQL.
            Using sqlconn As SqlClient.SqlConnection = New SqlClient.SqlConnection(connString)
                ' When @cols is NULL because no PC rows fall in the range, the procedure returns
                ' an empty result with only a Registrationdate column and stops. The caller still
                ' receives a result set instead of an error from an empty IN list.
                sqlconn.Open()
                ' The dynamic SQL runs through EXEC in a nested scope that can still read
                ' #PROFINAL, because a temp table created by a procedure is visible to the batches
                ' it executes. Example: on one date with two PC rows in region A and one in region
                ' B, and A the busier over the range, @cols is [A],[B] and that date reads A=2,
                ' B=1. Dates with no PC rows produce no row at all.
                Using sqlCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, sqlconn)
                    ' No CommandTimeout is set, so the SqlCommand default of 30 seconds applies to
                    ' storing this definition.
                    sqlCommand.ExecuteNonQuery()
                End Using
            End Using
            ' Reached only when the server accepted the definition.
            Created = True
        Catch ex As Exception
            ' Like the first function, a failure replaces Errorlog with the exception message, and
            ' success leaves the caller's value untouched.
            Errorlog = ex.Message
            Created = False
        End Try

        ' True means the pivot procedure now exists with this body, whether it was created or
        ' altered.
        Return Created

    End Function

    ''' <summary>
    ''' Seeds rule ID 4 only when no row with that ID exists. An existing row is left as it is and
    ''' is not updated to these values.
    ''' </summary>
    Public Function ResetModelAlteringRulesBasedOnFuelTable(ByVal connString As String, ByRef Errorlog As String) As Boolean

        ' Stays False unless the transaction commits.
        Dim toReturn As Boolean = False
        ' Errorlog is cleared here, so on success the caller sees an empty string. The other
        ' functions write Errorlog only when they fail.
        Errorlog = ""

        Try
            ' Disposing these Using blocks closes the connection. A transaction disposed without
            ' Commit is rolled back by SqlClient, so an exception that escapes before Commit
            ' cannot leave a half-written row.
            Using sqlconn As New SqlConnection(connString)
                sqlconn.Open()

                ' The existence check and the insert share one transaction, so a failure between
                ' them leaves the table unchanged.
                Using sqlTran As SqlTransaction = sqlconn.BeginTransaction()
                    ' The inner handler covers the check, the insert and the commit, which all run
                    ' inside the transaction. The outer handler covers only Open and
                    ' BeginTransaction.
                    Try

                        ' The query yields the constant 1 when rule 4 exists and no row otherwise;
                        ' only the presence of a row matters.
                        Dim checkSql As String =
                                                "SELECT 1 FROM [ModelAlteringRulesBasedOnFuel] WHERE [ID] = 4;"

                        Dim shouldInsert As Boolean = False

                        ' A command on a connection with an open transaction must be given that
                        ' transaction, or SqlClient refuses to execute it; both commands here pass
                        ' sqlTran for that reason.
                        Using checkCmd As New SqlCommand(checkSql, sqlconn, sqlTran)
                            ' A timeout of 0 lets the check wait without limit.
                            checkCmd.CommandTimeout = 0
                            ' ExecuteScalar returns Nothing when the query yields no rows, and the
                            ' value 1 when the rule is present.
                            Dim result = checkCmd.ExecuteScalar()
                            shouldInsert = (result Is Nothing)
                        End Using

                        ' When the row already exists nothing is written. Execution still
                        ' continues to Commit, which ends the transaction that only read.
                        If shouldInsert Then

                            Dim insertSql As String =
                                                    "INSERT INTO [ModelAlteringRulesBasedOnFuel]
                                                      ([ID],[KodikosOximatos],[WebCategoryOfCharging],[ImportedFuelCode],[AppendToModel],[Notes])
                                                      VALUES
                                                      (@ID, @KodikosOximatos, @WebCategoryOfCharging, @ImportedFuelCode, @AppendToModel, @Notes);"

                            ' The insert uses the same connection and transaction as the check, so
                            ' both commit or roll back together.
                            Using insertCmd As New SqlCommand(insertSql, sqlconn, sqlTran)
                                insertCmd.CommandTimeout = 0

                                ' The ID is supplied explicitly, and it is the same value the
                                ' existence check looks for, so a later run finds this row and
                                ' skips the insert.
                                insertCmd.Parameters.Add("@ID", SqlDbType.Int).Value = 4
                                insertCmd.Parameters.Add("@KodikosOximatos", SqlDbType.NVarChar, 5).Value = "T"
                                insertCmd.Parameters.Add("@WebCategoryOfCharging", SqlDbType.NVarChar, 250).Value = "3.2.1.8. Ονομαστική ισχύς κινητήρα ή 3.3.1.1.1. Μέγιστη καθαρή ισχύς ηλεκτροκινητήρα (KW)"
                                ' The fuel code is sent as text, which keeps its leading zero;
                                ' sent as an integer it would become 6.
                                insertCmd.Parameters.Add("@ImportedFuelCode", SqlDbType.NVarChar, 10).Value = "06"
                                insertCmd.Parameters.Add("@AppendToModel", SqlDbType.NVarChar, 50).Value = "kW"
                                ' NChar stores the note padded with spaces to 100 characters.
                                insertCmd.Parameters.Add("@Notes", SqlDbType.NChar, 100).Value = "All Records should have kW world at AppendToModel"

                                ' Inserts one row. Any server error here, such as a constraint
                                ' violation or a value the column rejects, throws and leads to the
                                ' rollback in the handler below.
                                insertCmd.ExecuteNonQuery()
                            End Using

                        End If

                        ' Commit runs on both paths: after inserting the rule or after finding it
                        ' already present.
                        sqlTran.Commit()
                        ' Set only after Commit succeeds, so a commit failure still reports False.
                        toReturn = True

                    Catch ex As Exception
                        ' Rollback errors are swallowed so that Errorlog keeps the message of the
                        ' failure that caused the rollback.
                        Try
                            ' Rollback can itself throw, for example when the connection has
                            ' already broken.
                            sqlTran.Rollback()
                        Catch
                        End Try

                        ' Errorlog receives the original failure's message, replacing the empty
                        ' string set at the start.
                        Errorlog = ex.Message
                        toReturn = False
                    End Try
                End Using
            End Using

        Catch ex As Exception
            ' This handler catches failures in opening the connection or starting the transaction,
            ' which happen before the inner handler is in place.
            Errorlog = ex.Message
            ' On this path no transaction was started or it could not begin, so nothing needs
            ' rolling back.
            toReturn = False
        End Try

        ' True only when the transaction committed, whether or not a row was inserted.
        Return toReturn

    End Function

    ''' <summary>
    ''' Installs the weight-aware definition of CreateXLSForGrapphReportSP. It keeps the same result
    ''' shapes as the four-parameter version, so chart code reading either one is unaffected.
    ''' </summary>
    Public Function EnsureCreateXLSForGrapphReportSPV2(ByVal connString As String, ByRef Errorlog As String) As Boolean

        ' Success flag, set True only after the server stores the weight-aware definition.
        Dim Created As Boolean = False

        ' This definition adds two optional weight bounds that default to NULL. Callers that pass
        ' only the original four parameters keep working and get the same filtering as before.
        Try
            ' This redefines CreateXLSForGrapphReportSP, the same procedure name the first
            ' function creates, so whichever of the two runs last decides the definition the
            ' database keeps.
            Dim sqlText As String =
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

            ' Each weight bound applies only when it is given, and both are inclusive. Example:
            ' @GVWlow 3500 with @GVWhigh NULL keeps rows weighing 3500 or more. A row with a NULL
            ' weight fails any bound that is given, because comparing NULL yields unknown, but it
            ' passes when both bounds are NULL.
            Using sqlconn As SqlClient.SqlConnection = New SqlClient.SqlConnection(connString)
                ' Here #PROFINAL is filled without an ORDER BY. The output order comes only from
                ' the final SELECTs, which sort by RegistrationDate.
                sqlconn.Open()

                ' The whole CREATE OR ALTER text goes in one command, so the server receives it as
                ' a single batch.
                Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, sqlconn)
                    ' Text is already the default command type; it is set explicitly here.
                    cmd.CommandType = CommandType.Text
                    ' A timeout of 0 lets the command wait without limit.
                    cmd.CommandTimeout = 0
                    ' Only stores the procedure; the weight filter and the row expansion run
                    ' later, when the procedure is executed.
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Reached only when ExecuteNonQuery returned without throwing.
            Created = True

        Catch ex As Exception
            ' Only the message is kept, so Errorlog holds the server's text for a rejected
            ' definition.
            Errorlog = ex.Message
            Created = False
        End Try

        ' True means CreateXLSForGrapphReportSP now has the six-parameter body.
        Return Created

    End Function

    ''' <summary>
    ''' Creates or replaces the procedure that adds a catalogue row to Allrev, or returns the ID of
    ''' a matching row.
    ''' </summary>
    Public Function EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP(ByVal connString As String, ByRef Errorlog As String) As Boolean

        ' Success flag for storing InsertDataFromDailyTaxToAllRevsSP.
        Dim Created As Boolean = False

        ' Which step ends the procedure decides what it returns. Failed validation gives NewID -1
        ' with return value -1. A found or inserted row gives its ID in NewID with return value 0.
        ' An error gives ErrorNumber and ErrorMessage columns with return value -2. A caller
        ' therefore needs the return value to know which columns the single result set holds.
        Try

            ' The duplicate check compares every field so that a NULL argument matches a NULL
            ' column.
            Dim sqlText As String =
                                "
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
                                        FROM [CarCodes]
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
                                        FROM dbo.Allrev WITH (UPDLOCK, HOLDLOCK);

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

            ' Validation looks up CarCodes where CarCode equals @TYPE_FOR_REPORTING. It fails when
            ' no such row exists or when that row's [Type for Reporting] is NULL. A NULL argument
            ' also fails, because equality with NULL matches no row.
            Using sqlconn As SqlClient.SqlConnection = New SqlClient.SqlConnection(connString)
                ' The duplicate check leaves out [4X4] and [NEW USED]. Two calls that differ only
                ' in those fields therefore return the first row's ID instead of inserting a
                ' second row. If several rows match, @ExistingID takes the ID of one of them.
                sqlconn.Open()
                ' A new ID is MAX(ID)+1, read under UPDLOCK and HOLDLOCK, which keeps concurrent
                ' callers from reading the same maximum until this transaction commits. Example:
                ' with a highest ID of 41 the new row gets 42; on an empty table ISNULL yields 0
                ' and the first ID is 1.
                Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, sqlconn)
                    ' Creating the procedure is limited to 120 seconds here, unlike the unlimited
                    ' timeout used for the weight-aware report.
                    cmd.CommandTimeout = 120
                    ' After each insert, the procedure sets [Special Category] to 'TAXI' on every
                    ' Allrev row whose [TYPE FOR REPORTING] is 'T', not only on the new row,
                    ' inside the same transaction.
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Reached only once the definition is stored.
            Created = True

        Catch ex As Exception
            ' ToString puts the exception type and stack trace into Errorlog, not only the message
            ' as the other functions do.
            Errorlog = ex.ToString()
            ' Failure result; Errorlog has already been replaced with the full exception text.
            Created = False
        End Try

        ' True means the procedure exists with this body; it says nothing about any later call to
        ' it.
        Return Created

    End Function

End Module
