Imports System.Data.SqlClient

''' <summary>
''' Holds one vehicle registration row as nullable fields, validates it and inserts it into
''' dbo.TenderTable. IsComplete checks the fields in a fixed order and reports the first rule
''' broken. ImportTenderRecord opens its own SqlConnection and counts rows with DeactivatedAt NULL
''' that match on area code, vehicle code, make, model, range and registration day. It inserts with
''' Active set to 1 only when that count is zero. ImportTenderRecord reads the record passed to it
''' rather than the instance it is called on, and reports the outcome through resultMessage as well
''' as its Boolean.
''' </summary>
Public Class TenderClass
    ''' <summary>
    ''' Nullable numbers let IsComplete tell a missing value apart from zero.
    ''' </summary>
    Public Property AreaCode As Integer?
    Public Property VehicleCode As String
    Public Property FactoryCode As Integer?
    Public Property TypeCode As Integer?
    Public Property Make As String
    Public Property Model As String
    Public Property Range As String
    Public Property EngineCC As Integer?
    Public Property GrossWeight As Integer?
    Public Property PassengerCount As Integer?
    Public Property FuelCode As Integer?
    Public Property Co2 As Integer?

    Public Property CompanyCode As Integer?
    Public Property Doors As Integer?
    Public Property RegistrationCount As Integer?
    Public Property RegistrationDate As Date?
    ''' <summary>
    ''' Written to the DateRegistered column as given; IsComplete does not check it.
    ''' </summary>
    Public Property DateRegistered As Date?

    ''' <summary>
    ''' Returns True only when the insert touches exactly one row. A duplicate, any other row count
    ''' or any exception returns False with a Greek message in resultMessage, and only a Nothing
    ''' record throws.
    ''' </summary>
    Public Function ImportTenderRecord(ByVal record As TenderClass, ByVal connectionString As String, ByRef resultMessage As String) As Boolean
        If record Is Nothing Then
            Throw New ArgumentNullException(NameOf(record))
        End If

        Try
            ' The duplicate check and the insert run one after the other on this same connection,
            ' which is disposed when the method leaves.
            Using con As New SqlConnection(connectionString)
                con.Open()

                ' Check for existing record using Area Code, Vehicle Code, Make, Model, Range, and first registration date
                Dim checkQuery As String = "SELECT COUNT(*) FROM [dbo].[TenderTable]
                 WHERE [Κωδικός Περιοχής] = @AreaCode
                   AND [Κωδικός Οχήματος] = @VehicleCode
                   AND [Make] = @Make
                   AND [Model] = @Model
                   AND [Range] = @Range
                   AND [Ημερομηνία Ταξινόμησης] = @RegistrationDate AND [DeactivatedAt] IS NULL;"
                Using checkCmd As New SqlCommand(checkQuery, con)
                    ' Each parameter here must match its column exactly for a row to count as a
                    ' duplicate.
                    checkCmd.Parameters.Add("@AreaCode", SqlDbType.Int).Value = record.AreaCode
                    checkCmd.Parameters.Add("@VehicleCode", SqlDbType.NVarChar, 50).Value = record.VehicleCode
                    checkCmd.Parameters.Add("@Make", SqlDbType.NVarChar, 250).Value = record.Make
                    checkCmd.Parameters.Add("@Model", SqlDbType.NVarChar, 250).Value = record.Model
                    checkCmd.Parameters.Add("@Range", SqlDbType.NVarChar, 250).Value = record.Range
                    ' Use only the date part for the registration date check
                    If record.RegistrationDate.HasValue Then
                        ' Time of day is cut off, so a value at 14:30 is compared as midnight of
                        ' the same day, matching the SQL date type.
                        checkCmd.Parameters.Add("@RegistrationDate", SqlDbType.Date).Value = record.RegistrationDate.Value.Date
                    Else
                        ' With the default ANSI_NULLS setting, '= NULL' matches no row, so a
                        ' record without a registration date is never counted as a duplicate.
                        checkCmd.Parameters.Add("@RegistrationDate", SqlDbType.Date).Value = DBNull.Value
                    End If

                    ' COUNT(*) returns a single integer row, so the conversion always sees a
                    ' number.
                    Dim exists As Integer = CInt(checkCmd.ExecuteScalar())
                    ' A single active match is enough to stop the import before the insert runs.
                    If exists > 0 Then
                        resultMessage = "Η εγγραφή υπάρχει ήδη, δεν μπορεί να γίνει εισαγωγή."
                        Return False
                    End If
                End Using

                ' Insert new record
                Dim insertQuery As String = "INSERT INTO [dbo].[TenderTable] (
                    [Κωδικός Περιοχής], [Κωδικός Οχήματος], [Κωδικός Εργοστασίου], [Κωδικός Τύπου],
                    [Make], [Model], [Range], [Κυλινδρισμός], [Μεικτό Βάρος], [Αριθμός Επιβατών],
                    [Κωδικός Καυσίμου], [Κωδικός Εταιρείας], [Πόρτες],[Εκπομπές CO2], [Πλήθος Ταξινομήσεων],
                    [Ημερομηνία Ταξινόμησης], [DateRegistered] ,[Active]
                 )
                 VALUES (
                    @AreaCode, @VehicleCode, @FactoryCode, @TypeCode,
                    @Make, @Model, @Range, @EngineCC, @GrossWeight, @PassengerCount,
                    @FuelCode, @CompanyCode, @Doors,@Co2, @RegistrationCount,
                    @RegistrationDate, @DateRegistered ,@Active 
                 );"

                Using cmd As New SqlCommand(insertQuery, con)
                    cmd.Parameters.Add("@AreaCode", SqlDbType.Int).Value = record.AreaCode
                    cmd.Parameters.Add("@VehicleCode", SqlDbType.NVarChar, 50).Value = record.VehicleCode
                    ' Missing optional numbers are sent as DBNull so the column receives NULL.
                    cmd.Parameters.Add("@FactoryCode", SqlDbType.Int).Value = If(record.FactoryCode.HasValue, record.FactoryCode.Value, DBNull.Value)
                    cmd.Parameters.Add("@TypeCode", SqlDbType.Int).Value = If(record.TypeCode.HasValue, record.TypeCode.Value, DBNull.Value)
                    ' Blank or whitespace-only text is stored as NULL rather than as an empty
                    ' string.
                    cmd.Parameters.Add("@Make", SqlDbType.NVarChar, 50).Value = If(String.IsNullOrWhiteSpace(record.Make), DBNull.Value, record.Make)
                    cmd.Parameters.Add("@Model", SqlDbType.NVarChar, 50).Value = If(String.IsNullOrWhiteSpace(record.Model), DBNull.Value, record.Model)
                    cmd.Parameters.Add("@Range", SqlDbType.NVarChar, 50).Value = If(String.IsNullOrWhiteSpace(record.Range), DBNull.Value, record.Range)
                    cmd.Parameters.Add("@EngineCC", SqlDbType.Int).Value = If(record.EngineCC.HasValue, record.EngineCC.Value, DBNull.Value)
                    cmd.Parameters.Add("@GrossWeight", SqlDbType.Int).Value = If(record.GrossWeight.HasValue, record.GrossWeight.Value, DBNull.Value)
                    cmd.Parameters.Add("@PassengerCount", SqlDbType.Int).Value = If(record.PassengerCount.HasValue, record.PassengerCount.Value, DBNull.Value)
                    cmd.Parameters.Add("@FuelCode", SqlDbType.Int).Value = If(record.FuelCode.HasValue, record.FuelCode.Value, DBNull.Value)
                    cmd.Parameters.Add("@CompanyCode", SqlDbType.Int).Value = If(record.CompanyCode.HasValue, record.CompanyCode.Value, DBNull.Value)
                    cmd.Parameters.Add("@Doors", SqlDbType.Int).Value = If(record.Doors.HasValue, record.Doors.Value, DBNull.Value)
                    cmd.Parameters.Add("@CO2", SqlDbType.Int).Value = If(record.Co2.HasValue, record.Co2.Value, DBNull.Value)
                    cmd.Parameters.Add("@RegistrationCount", SqlDbType.Int).Value = If(record.RegistrationCount.HasValue, record.RegistrationCount.Value, DBNull.Value)
                    ' Use only the date part for the registration date
                    cmd.Parameters.Add("@RegistrationDate", SqlDbType.Date).Value = If(record.RegistrationDate.HasValue, record.RegistrationDate.Value.Date, DBNull.Value)
                    ' Sent without the null handling or date trimming applied to RegistrationDate.
                    cmd.Parameters.Add("@DateRegistered", SqlDbType.Date).Value = record.DateRegistered
                    ' Every inserted row starts active; the duplicate check looks at
                    ' DeactivatedAt, not at this flag.
                    cmd.Parameters.Add("@Active", SqlDbType.Bit).Value = 1

                    Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                    ' A single-row INSERT reports 1 on success; any other count is reported as a
                    ' failure.
                    If rowsAffected = 1 Then
                        resultMessage = "Εισαγωγή επιτυχής"
                        Return True
                    Else
                        resultMessage = "Αποτυχία εισαγωγής εγγραφής."
                        Return False
                    End If
                End Using
            End Using

        Catch ex As Exception
            ' Connection, check and insert errors all land here, with the exception text appended
            ' to a fixed Greek prefix.
            resultMessage = "Αποτυχία εισαγωγής εγγραφής λόγω λάθους " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns (False, message) for the first field that fails, in the order written, or (True,
    ''' empty string) when all pass. Area, factory, type and fuel codes and the registration count
    ''' must be above zero; company code, engine size, weight, passengers, doors and CO2 may be
    ''' zero. E.g. AreaCode 0 fails because Not (0 &gt; 0) is True, while CompanyCode 0 passes since
    ''' 0 &gt;= 0.
    ''' </summary>
    Public Function IsComplete() As Tuple(Of Boolean, String)

        ' OrElse stops before the comparison when the value is Nothing, so a missing value is
        ' reported rather than compared.
        If AreaCode Is Nothing OrElse Not AreaCode > 0 Then
            Return New Tuple(Of Boolean, String)(False, "Κωδικός Περιοχής είναι υποχρεωτικός και πρέπει να είναι θετικός ακέραιος.")
        End If

        If String.IsNullOrWhiteSpace(VehicleCode) Then
            Return New Tuple(Of Boolean, String)(False, "Κωδικός Οχήματος είναι υποχρεωτικός.")
        End If

        If FactoryCode Is Nothing OrElse Not FactoryCode > 0 Then
            Return New Tuple(Of Boolean, String)(False, "Κωδικός Εργοστασίου είναι υποχρεωτικός και πρέπει να είναι θετικός ακέραιος.")
        End If

        If TypeCode Is Nothing OrElse Not TypeCode > 0 Then
            Return New Tuple(Of Boolean, String)(False, "Κωδικός Τύπου είναι υποχρεωτικός και πρέπει να είναι θετικός ακέραιος.")
        End If

        If String.IsNullOrWhiteSpace(Make) Then
            Return New Tuple(Of Boolean, String)(False, "Το Make είναι υποχρεωτικό.")
        End If

        If String.IsNullOrWhiteSpace(Model) Then
            Return New Tuple(Of Boolean, String)(False, "Το Model είναι υποχρεωτικό.")
        End If

        If String.IsNullOrWhiteSpace(Range) Then
            Return New Tuple(Of Boolean, String)(False, "Το Range είναι υποχρεωτικό.")
        End If

        If FuelCode Is Nothing OrElse Not FuelCode > 0 Then
            Return New Tuple(Of Boolean, String)(False, "Κωδικός Καυσίμου είναι υποχρεωτικός και πρέπει να είναι θετικός ακέραιος.")
        End If

        If CompanyCode Is Nothing OrElse Not CompanyCode >= 0 Then
            Return New Tuple(Of Boolean, String)(False, "Κωδικός Εταιρείας είναι υποχρεωτικός και πρέπει να είναι θετικός ακέραιος.")
        End If

        If EngineCC Is Nothing OrElse Not EngineCC >= 0 Then
            Return New Tuple(Of Boolean, String)(False, "Κυλινδρισμός είναι υποχρεωτικός και πρέπει να είναι μη αρνητικός ακέραιος.")
        End If

        If GrossWeight Is Nothing OrElse Not GrossWeight >= 0 Then
            Return New Tuple(Of Boolean, String)(False, "Μεικτό Βάρος είναι υποχρεωτικό και πρέπει να είναι μη αρνητικός ακέραιος.")
        End If

        If PassengerCount Is Nothing OrElse Not PassengerCount >= 0 Then
            Return New Tuple(Of Boolean, String)(False, "Αριθμός Επιβατών είναι υποχρεωτικός και πρέπει να είναι μη αρνητικός ακέραιος.")
        End If

        If Doors Is Nothing OrElse Not Doors >= 0 Then
            Return New Tuple(Of Boolean, String)(False, "Οι Πόρτες είναι υποχρεωτικές και πρέπει να είναι μη αρνητικός ακέραιος.")
        End If

        If Co2 Is Nothing OrElse Not Co2 >= 0 Then
            Return New Tuple(Of Boolean, String)(False, "Κωδικός Εκπομπών CO2 είναι υποχρεωτικός και πρέπει να είναι μη αρνητικός ακέραιος.")
        End If

        If RegistrationCount Is Nothing OrElse Not RegistrationCount > 0 Then
            Return New Tuple(Of Boolean, String)(False, "Πλήθος Ταξινομήσεων είναι υποχρεωτικό και πρέπει να είναι θετικός ακέραιος.")
        End If

        If RegistrationDate Is Nothing Then
            Return New Tuple(Of Boolean, String)(False, "Ημερομηνία Ταξινόμησης είναι υποχρεωτική.")
        End If

        ' A date holding the minimum value is rejected just like a missing one.
        If RegistrationDate.Value = Date.MinValue Then
            Return New Tuple(Of Boolean, String)(False, "Ημερομηνία Ταξινόμησης δεν μπορεί να είναι η ελάχιστη δυνατή τιμή.")
        End If

        ' An empty message signals that every check passed.
        Return New Tuple(Of Boolean, String)(True, "")
    End Function

    Public Sub AddInformationToTenderObject(ImportedTenderObject As TenderClass)
    End Sub

End Class
