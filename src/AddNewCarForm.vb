' Runs a form for entering tender vehicles and lists the active ones already stored in SQL Server.
' Choosing a vehicle type loads its makes, choosing a make loads its models, and a chosen or typed
' model loads ranges; each step clears the choices below it. Every edit copies all inputs into the
' shared TenderObject and asks it whether the record is complete, which turns the import button on
' or off. A successful import resets the form through InitAllContents, and deleting rows
' deactivates them one by one and then reloads the grid. The _SuspendHandlers flag stops the
' change handlers from reacting while code itself fills or clears controls.
Imports System.Data.SqlClient
Imports System.Globalization
Public Class AddNewCarForm
    ''' <summary>
    ''' Balloon tooltip for the labels that carry default values; kept apart from the designer's
    ''' ToolTip component, which holds the fixed field hints.
    ''' </summary>
    Private MyToolTip As New System.Windows.Forms.ToolTip
    Private ErrorLog As String
    ''' <summary>
    ''' Re-entrancy guard checked first by every change handler; set while code fills combos or
    ''' clears fields so those changes don't start cascades or status checks.
    ''' </summary>
    Private _SuspendHandlers As Boolean
    ''' <summary>
    ''' Active TenderRules row for the chosen vehicle type, read again on each type change; only row
    ''' 0 is used.
    ''' </summary>
    Private TenderRules As New DataTable
    ''' <summary>
    ''' Defaults read from TenderRules, kept as text only for the hover tooltips; InitAllContents
    ''' resets them to empty.
    ''' </summary>
    Private DefaultGrossWeight As String
    Private DefaultPassengerCount As String
    Private DefaultCo2 As String
    ''' <summary>
    ''' Holds the record being built; CheckIfAllAreRegistered refills it from the controls on every
    ''' edit, and ImportData_Click writes it to the database.
    ''' </summary>
    Private TenderObject As TenderClass
    Private Sub AddNewCarForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Setting the tooltip to appear above the label
        'Allow three seconds to read the message, show after 200 ms and reshow another 100ms
        MyToolTip.IsBalloon = True
        MyToolTip.AutoPopDelay = 3000
        MyToolTip.InitialDelay = 200
        MyToolTip.ReshowDelay = 100
        MyToolTip.ShowAlways = True
        ' The flag stays set through InitAllContents until that method clears it at its end, so
        ' loading doesn't fire the status check.
        _SuspendHandlers = True

        'Show version
        Dim AppVersion As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = "Φόρμα Εισαγωγής Αυτοκινήτων Διαγωνισμού : " & AppVersion.Major.ToString & "." &
               AppVersion.Minor.ToString & "." & AppVersion.Build.ToString & "." & AppVersion.Revision.ToString

        Call InitAllContents()

        ' The import button stays off until CheckIfAllAreRegistered finds a complete record, and
        ' the delete button until a grid row is selected.
        ImportData.Enabled = False
        DeleteSelectedRecords.Enabled = False
        TenderObject = New TenderClass

    End Sub
    ''' <summary>
    ''' Returns the form to its empty state: reloads the grid, starts a new TenderObject, rebinds
    ''' the type and fuel lists, clears every input and sets the date to today. Called on load and
    ''' after each successful import.
    ''' </summary>
    Private Sub InitAllContents()
    ' Clearing the default values coming from SQL TenderRules
    DefaultGrossWeight = ""
    DefaultPassengerCount = ""
    DefaultCo2 = ""

    ' Everything below changes controls whose handlers would otherwise rebuild the cascade or
    ' refill TenderObject halfway through the reset.
    _SuspendHandlers = True
        LoadTenderTableIntoGrid(My.Settings.VehicleStatsConnectionString)
        TenderObject = New TenderClass
        'Setting tooltips
        ToolTip.SetToolTip(makecmb, "Επιλογή από λίστα Make.")
        ToolTip.SetToolTip(Label5, "Επιλογή από λίστα Make.")
        ToolTip.SetToolTip(modelcmb, "Επιλογή από λίστα Model ή εισαγωγή άλλου Model εκτός λίστας.")
        ToolTip.SetToolTip(Label6, "Επιλογή από λίστα Model ή εισαγωγή άλλου Model εκτός λίστας.")
        ToolTip.SetToolTip(rangecmb, "Επιλογή από λίστα Range.")
        ToolTip.SetToolTip(Label7, "Επιλογή από λίστα Range.")
        ToolTip.SetToolTip(Kulindrismos, "Μέχρι 5 ψηφία.0 εάν δεν υπάρχει σχετική πληροφορία.")
        ToolTip.SetToolTip(Meiktobaros, "Μέχρι 4 ψηφία.0 εάν δεν υπάρχει σχετική πληροφορία.")
        ToolTip.SetToolTip(ArithmosEpibaton, "Μέχρι 3 ψηφία.0 εάν δεν υπάρχει σχετική πληροφορία.")
        ToolTip.SetToolTip(portes, "Μέχρι 2 ψηφία.1 εάν δεν υπάρχει σχετική πληροφορία.")
        ToolTip.SetToolTip(Meiktobaros, "Μέχρι 4 ψηφία.0 εάν δεν υπάρχει σχετική πληροφορία.")
        ToolTip.SetToolTip(plithostaxinomisis, "Μέχρι 3 ψηφία.Συνολικός αριθμός ταξινόμησης για αυτή την εγγραφή.")
        ' vehicle type code
        KodikosOximatosCMB.DropDownStyle = ComboBoxStyle.DropDownList
        ' Each item shows the code in brackets before the raw type, so code X with raw name Y
        ' displays as "(X) Y", while SelectedValue stays X; only types flagged TenderRelated are
        ' listed.
        KodikosOximatosCMB.DataSource = GetDataTableBySendingACommand("SELECT DISTINCT [Type for Reporting],'('+[Type for Reporting]+') '+[TypeRaw] AS TYPERAW  FROM [CarCodes] WHERE [TenderRelated]=1", ErrorLog)
        KodikosOximatosCMB.DisplayMember = "TYPERAW"
        KodikosOximatosCMB.ValueMember = "Type for Reporting"
        KodikosOximatosCMB.AutoSize = True
        ' Binding a DataSource selects the first row, so the index is reset to leave nothing
        ' chosen.
        KodikosOximatosCMB.SelectedIndex = -1
        '-----------------------------

        'fuel type names
        fuelcmb.DropDownStyle = ComboBoxStyle.DropDownList
        ' Same "(code) name" display as the type list; SelectedValue is FuelCode, which
        ' CheckIfAllAreRegistered later converts to an integer.
        fuelcmb.DataSource = GetDataTableBySendingACommand("SELECT DISTINCT [FuelCode],'('+[FuelCode]+') '+[GreekFuelName] AS [NAME] FROM [FuelCodes]", ErrorLog)
        fuelcmb.DisplayMember = "NAME"
        fuelcmb.ValueMember = "FuelCode"
        fuelcmb.AutoSize = True
        fuelcmb.SelectedIndex = -1
        '----------------------------------

        Kulindrismos.Clear()
        Meiktobaros.Clear()
        ArithmosEpibaton.Clear()
        portes.Clear()
        plithostaxinomisis.Clear()
        hmerominiataxinomisis.Clear()
        CO2.Clear()
        KodikosOximatosCMB.SelectedIndex = -1
        makecmb.SelectedIndex = -1
        modelcmb.SelectedIndex = -1
        rangecmb.SelectedIndex = -1
        fuelcmb.SelectedIndex = -1
        ' Make, model and range stay disabled until the type handler enables them one step at a
        ' time.
        makecmb.Enabled = False
        modelcmb.Enabled = False
        rangecmb.Enabled = False
        ImportData.Enabled = False

        ' SetDate raises DateChanged, but the status check returns early while the flag is set;
        ' the date box is filled explicitly in the same format ParseDateOrNull expects.
        MonthCalendar1.SetDate(Date.Today)
        hmerominiataxinomisis.Text = MonthCalendar1.SelectionStart.ToString("yyyy-MM-dd")
        ' Green on these labels means a TenderRules default was applied, so they go back to the
        ' normal colour with the fields.
        LabelMeiktobaros.BackColor = Control.DefaultBackColor
        LabelArithmosEpibaton.BackColor = Control.DefaultBackColor
        EkpompiKausaeriwn.BackColor = Control.DefaultBackColor
        _SuspendHandlers = False
    End Sub

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted SQL literal, so O'Brien becomes
    ''' O''Brien; Nothing becomes an empty string through Convert.ToString.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Starts the cascade: loads the makes for the chosen type, drops their list open, clears
    ''' model, range and fuel, and fills weight, passenger count and CO2 from an active TenderRules
    ''' row when there is one.
    ''' </summary>
    Private Sub KodikosOximatosCMB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles KodikosOximatosCMB.SelectedIndexChanged
        If _SuspendHandlers Then Exit Sub
        If KodikosOximatosCMB.SelectedIndex > -1 Then
            ' Set before rebinding makecmb and writing to the text boxes, so neither the make
            ' handler nor the status check runs on these changes.
            _SuspendHandlers = True
            makecmb.Enabled = Me.Enabled
            makecmb.DropDownStyle = ComboBoxStyle.DropDownList
            makecmb.DataSource = GetDataTableBySendingACommand("SELECT DISTINCT MAKE FROM [Allrev] WHERE [TYPE FOR REPORTING]='" & SqlText(KodikosOximatosCMB.SelectedValue) & "' ORDER BY MAKE", ErrorLog)
            makecmb.DisplayMember = "MAKE"
            makecmb.ValueMember = "MAKE"
            makecmb.AutoSize = True
            makecmb.SelectedIndex = -1
            makecmb.Focus()
            makecmb.DroppedDown = True
            ' Clearing the model and range sources throws away lists built for the previous type.
            rangecmb.DataSource = Nothing
            modelcmb.DataSource = Nothing
            'Clearing everything
            modelcmb.SelectedIndex = -1
            rangecmb.SelectedIndex = -1
            fuelcmb.SelectedIndex = -1



            'Check for the default values
            TenderRules = GetDataTableBySendingACommand("SELECT * FROM [TenderRules] WHERE CARCODE='" & SqlText(KodikosOximatosCMB.SelectedValue) & "' AND [Active]=1", ErrorLog)
            If TenderRules IsNot Nothing AndAlso TenderRules.Rows.Count > 0 Then

                Dim row As DataRow = TenderRules.Rows(0)
                ' Each default is applied separately: a non-null column fills the box, marks its
                ' label green and keeps the value for the hover tip; a null column clears the box
                ' and colour.
                If row("DefaultGrossWeight") IsNot DBNull.Value Then
                    Meiktobaros.Text = row("DefaultGrossWeight").ToString().Trim()
                    LabelMeiktobaros.BackColor = Color.LightGreen
                    DefaultGrossWeight = row("DefaultGrossWeight").ToString().Trim()
                Else
                    Meiktobaros.Clear()
                    LabelMeiktobaros.BackColor = Control.DefaultBackColor
                End If

                If row("DefaultPassengerCount") IsNot DBNull.Value Then
                    ArithmosEpibaton.Text = row("DefaultPassengerCount").ToString().Trim()
                    LabelArithmosEpibaton.BackColor = Color.LightGreen
                    DefaultPassengerCount = row("DefaultPassengerCount").ToString().Trim()
                Else
                    ArithmosEpibaton.Clear()
                    LabelArithmosEpibaton.BackColor = Control.DefaultBackColor
                End If

                If row("DefaultCo2") IsNot DBNull.Value Then
                    CO2.Text = row("DefaultCo2").ToString().Trim()
                    EkpompiKausaeriwn.BackColor = Color.LightGreen
                    DefaultCo2 = row("DefaultCo2").ToString().Trim()
                Else
                    CO2.Clear()
                    EkpompiKausaeriwn.BackColor = Control.DefaultBackColor
                End If
            Else
                Meiktobaros.Clear()
                LabelMeiktobaros.BackColor = Control.DefaultBackColor
                ArithmosEpibaton.Clear()
                LabelArithmosEpibaton.BackColor = Control.DefaultBackColor
                CO2.Clear()
                EkpompiKausaeriwn.BackColor = Control.DefaultBackColor
            End If 'if tenderrules<>nothing

            _SuspendHandlers = False
        Else
            ' With no type chosen the lower combos are only disabled; their contents stay as they
            ' were.
            makecmb.Enabled = False
            modelcmb.Enabled = False
            rangecmb.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Hides any tip still showing so the new one starts a full three-second display, placed at the
    ''' control's horizontal middle and 30 pixels above it.
    ''' </summary>
    Private Sub ShowHelpTip(ctrl As Control, message As String)
        MyToolTip.Hide(ctrl)
        Dim x As Integer = ctrl.Width \ 2
        Dim y As Integer = -30
        MyToolTip.Show(message, ctrl, x, y, 3000)
    End Sub
    ''' <summary>
    ''' Sets the tooltip text only while the label is green, that is while a default is in force,
    ''' and adds the stored default to the hint.
    ''' </summary>
    Private Sub LabelMeiktobaros_MouseHover(sender As Object, e As EventArgs) Handles LabelMeiktobaros.MouseHover
        If LabelMeiktobaros.BackColor = Color.LightGreen Then
            MyToolTip.SetToolTip(LabelMeiktobaros, "Προαιρετικό πεδίο για το Μεικτό Βάρος. Default τιμή: " & DefaultGrossWeight)
        End If
    End Sub

    Private Sub LabelArithmosEpibaton_MouseHover(sender As Object, e As EventArgs) Handles LabelArithmosEpibaton.MouseHover
        If LabelArithmosEpibaton.BackColor = Color.LightGreen Then
            MyToolTip.SetToolTip(LabelArithmosEpibaton, "Προαιρετικό πεδίο για τον Αριθμό Επιβατών. Default τιμή: " & DefaultPassengerCount)
        End If
    End Sub

    Private Sub EkpompiKausaeriwn_MouseHover(sender As Object, e As EventArgs) Handles EkpompiKausaeriwn.MouseHover
        If EkpompiKausaeriwn.BackColor = Color.LightGreen Then
            MyToolTip.SetToolTip(EkpompiKausaeriwn, "Προαιρετικό πεδίο για τις Εκπομπές CO2. Default τιμή: " & DefaultCo2)
        End If
    End Sub

    ''' <summary>
    ''' Second cascade step: rebinds the models for the chosen type and make, then opens the list
    ''' for the user.
    ''' </summary>
    Private Sub makecmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles makecmb.SelectedIndexChanged
        If _SuspendHandlers Then Exit Sub
        ' And evaluates both sides, which does no harm here because both are plain index reads.
        If KodikosOximatosCMB.SelectedIndex > -1 And makecmb.SelectedIndex > -1 Then
            rangecmb.DataSource = Nothing
            modelcmb.DataSource = Nothing
            _SuspendHandlers = True
            modelcmb.Enabled = Me.Enabled

            ' An editable drop-down with suggest-append from the list items lets the user pick a
            ' model or type one that isn't listed.
            modelcmb.DropDownStyle = ComboBoxStyle.DropDown
            modelcmb.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            modelcmb.AutoCompleteSource = AutoCompleteSource.ListItems

            Dim ModelsDT As DataTable = GetDataTableBySendingACommand("SELECT DISTINCT MODEL FROM [Allrev] WHERE [TYPE FOR REPORTING] = '" & SqlText(KodikosOximatosCMB.SelectedValue) & "' AND MAKE = '" & SqlText(makecmb.SelectedValue) & "' ORDER BY MODEL", ErrorLog)
            modelcmb.DataSource = ModelsDT
            modelcmb.DisplayMember = "MODEL"
            modelcmb.ValueMember = "MODEL"
            modelcmb.AutoSize = True
            ' In DropDown style the edit box keeps its text after the index is reset, so it is
            ' cleared on its own; the flag keeps that TextChanged from reloading ranges.
            modelcmb.SelectedIndex = -1
            modelcmb.Text = ""
            modelcmb.Focus()
            modelcmb.DroppedDown = True
            _SuspendHandlers = False
        Else
            modelcmb.Enabled = False
            rangecmb.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Loads the range list for the current type where the make or the model matches. AlterFocus is
    ''' true only for a list choice, so the caret isn't pulled away while a model is being typed.
    ''' </summary>
    Private Sub HandleModelChanged(ByVal AlterFocus As Boolean)
        If _SuspendHandlers Then Exit Sub
        If makecmb.SelectedIndex > -1 Or modelcmb.SelectedIndex > -1 Then
            rangecmb.Enabled = Me.Enabled
            rangecmb.DropDownStyle = ComboBoxStyle.DropDownList
            ' A typed model that isn't in the list leaves SelectedValue Nothing, which SqlText
            ' turns into an empty string, so the query then matches ranges by make alone.
            Dim DistinctData As String = "SELECT DISTINCT RANGE FROM [Allrev] WHERE [TYPE FOR REPORTING]='" & SqlText(KodikosOximatosCMB.SelectedValue) & "' AND (MAKE ='" & SqlText(makecmb.SelectedValue) & "' OR MODEL ='" & SqlText(modelcmb.SelectedValue) & "') ORDER BY RANGE"

            rangecmb.DataSource = GetDataTableBySendingACommand(DistinctData, ErrorLog)
            rangecmb.DisplayMember = "RANGE"
            rangecmb.ValueMember = "RANGE"
            rangecmb.AutoSize = True
            rangecmb.SelectedIndex = -1
            If AlterFocus Then
                rangecmb.Focus()
                rangecmb.DroppedDown = True
            End If

        Else
            rangecmb.Enabled = False
        End If


    End Sub
    Private Sub modelcmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles modelcmb.SelectedIndexChanged
        HandleModelChanged(True)
    End Sub


    Private Sub modelcmb_TextChanged(sender As Object, e As EventArgs) Handles modelcmb.TextChanged
        HandleModelChanged(False)
    End Sub

    ''' <summary>
    ''' Keeps the date box in the same yyyy-MM-dd form that ParseDateOrNull accepts.
    ''' </summary>
    Private Sub MonthCalendar1_DateChanged(sender As Object, e As DateRangeEventArgs) Handles MonthCalendar1.DateChanged
        hmerominiataxinomisis.Text = e.Start.ToString("yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' Wired to every input's change event: copies all controls into TenderObject, asks it whether
    ''' the record is complete, and shows the outcome in the two status labels while turning the
    ''' import button on or off.
    ''' </summary>
    Public Sub CheckIfAllAreRegistered() Handles KodikosOximatosCMB.SelectedIndexChanged, KodikosPerioxis.TextChanged, rangecmb.SelectedIndexChanged, modelcmb.SelectedIndexChanged, makecmb.SelectedIndexChanged, ArithmosEpibaton.TextChanged, Meiktobaros.TextChanged, Kulindrismos.TextChanged, plithostaxinomisis.TextChanged, portes.TextChanged, MonthCalendar1.DateChanged, fuelcmb.SelectedIndexChanged, CO2.TextChanged
        If _SuspendHandlers Then Exit Sub
        If TenderObject Is Nothing Then Exit Sub

        Try
            ' NumberValue is shared by several fields, which is safe because each TryParse
            ' overwrites it before it is read.
            Dim AreaValue, FactoryValue, TypeValue, NumberValue, CompanyValue As Integer
            'checking only the tender number-4digits,todaysdate
            With TenderObject
                ' Text that doesn't parse becomes Nothing rather than 0; TryParse rejects group
                ' separators, so "1.500" leaves the field empty.
                .AreaCode = If(Integer.TryParse(KodikosPerioxis.Text, AreaValue), AreaValue, CType(Nothing, Integer?))
                .VehicleCode = If(KodikosOximatosCMB.SelectedIndex > -1, KodikosOximatosCMB.SelectedValue?.ToString(), Nothing)
                .FactoryCode = If(Integer.TryParse(kodikosergostasiou.Text, FactoryValue), FactoryValue, CType(Nothing, Integer?))
                .TypeCode = If(Integer.TryParse(KwdikosTypou.Text, TypeValue), TypeValue, CType(Nothing, Integer?))
                .Make = SelectedString(makecmb)
                ' Text is used instead of SelectedValue so a model typed outside the list is still
                ' recorded.
                .Model = modelcmb.Text.Trim() ' allow manual or selected
                .Range = SelectedString(rangecmb)
                .EngineCC = If(Integer.TryParse(Kulindrismos.Text, NumberValue), NumberValue, CType(Nothing, Integer?))
                .GrossWeight = If(Integer.TryParse(Meiktobaros.Text, NumberValue), NumberValue, CType(Nothing, Integer?))
                .PassengerCount = If(Integer.TryParse(ArithmosEpibaton.Text, NumberValue), NumberValue, CType(Nothing, Integer?))
                .Doors = If(Integer.TryParse(portes.Text, NumberValue), NumberValue, CType(Nothing, Integer?))
                .Co2 = If(Integer.TryParse(CO2.Text, NumberValue), NumberValue, CType(Nothing, Integer?))
                .RegistrationCount = If(Integer.TryParse(plithostaxinomisis.Text, NumberValue), NumberValue, CType(Nothing, Integer?))
                ' With no fuel chosen, CInt of Nothing gives 0; a code that isn't numeric throws,
                ' and the Catch below reports it and disables import.
                .FuelCode = CInt(SelectedString(fuelcmb))
                .CompanyCode = If(Integer.TryParse(KodikosEtairias.Text, CompanyValue), CompanyValue, CType(Nothing, Integer?))
                .RegistrationDate = ParseDateOrNull(hmerominiataxinomisis.Text)
                ' The entry date is always today, separate from the registration date typed or
                ' picked by the user.
                .DateRegistered = Date.Today

            End With

            ' Item1 says whether the record is complete; Item2 holds the message shown in the
            ' second status label when it isn't.
            Dim result As Tuple(Of Boolean, String) = TenderObject.IsComplete()
            If result.Item1 Then
                UpdateStatusLabel(1, "✔ Όλα τα πεδία έχουν συμπληρωθεί, μπορεί να γίνει καταχώρηση.", Color.LightGreen)
                UpdateStatusLabel(2, "", Control.DefaultBackColor)
                ImportData.Enabled = True
            Else
                UpdateStatusLabel(1, "✘ Υπάρχουν πεδία που δεν έχουν συμπληρωθεί ακόμη.", Color.Azure)
                UpdateStatusLabel(2, result.Item2, Color.LightCoral)
                ImportData.Enabled = False
            End If
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Σφάλμα κατά την εισαγωγή στοιχείων ! " & ex.Message, Color.LightCoral)
            ImportData.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' ID 1 writes the general status label and ID 2 the label below it; any other ID does nothing.
    ''' </summary>
    Public Sub UpdateStatusLabel(ID As SByte, InputText As String, Optional SelectedColor As Color = Nothing)
        If ID = 1 Then
            If StatusLabel Is Nothing Then Exit Sub
            StatusLabel.Text = InputText
            StatusLabel.BackColor = SelectedColor
        ElseIf ID = 2 Then
            If StatusSQLLabel Is Nothing Then Exit Sub
            StatusSQLLabel.Text = InputText
            StatusSQLLabel.BackColor = SelectedColor
        End If
    End Sub
    ''' <summary>
    ''' Returns the bound value only when an item is really selected, so a combo with index -1 gives
    ''' Nothing instead of a leftover value.
    ''' </summary>
    Private Function SelectedString(ByVal cmb As System.Windows.Forms.ComboBox) As String
        If cmb.SelectedIndex > -1 AndAlso cmb.SelectedValue IsNot Nothing Then
            Return cmb.SelectedValue.ToString()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Only an exact yyyy-MM-dd string parses; slashes, a time part or a shorter year give Nothing,
    ''' so the record counts as having no registration date.
    ''' </summary>
    Private Function ParseDateOrNull(text As String) As Date?
        Dim dt As Date
        If Date.TryParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then
            Return dt
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' TenderObject writes itself through ImportTenderRecord and fills Output with the message to
    ''' show. The form is reset only on success, so after a failure the user can correct the inputs
    ''' and retry.
    ''' </summary>
    Private Sub ImportData_Click(sender As Object, e As EventArgs) Handles ImportData.Click
    Dim Output As String = String.Empty

    'Call the import to PendingVehicles
    If Not TenderObject.ImportTenderRecord(TenderObject, My.Settings.VehicleStatsConnectionString, Output) Then ' writing to SQL, failed
        MsgBox(Output, vbCritical, "Αποτυχία Εισαγωγής Εγγραφής")
    Else
        MsgBox(Output, vbInformation, "Επιτυχία Εισαγωγής Εγγραφής")
        InitAllContents()
    End If

    End Sub

    ''' <summary>
    ''' Shows only rows not yet deactivated, newest entry first, read-only and without the new-row
    ''' line. Fill opens and closes the connection itself; on error the status label shows it and
    ''' the grid keeps its old data.
    ''' </summary>
    Public Sub LoadTenderTableIntoGrid(connectionString As String)
        Dim Query As String = "SELECT * FROM [TenderTable] WHERE [DeactivatedAt] IS NULL ORDER BY [DateRegistered] DESC ;"

        Try
            Using conn As New SqlConnection(connectionString)
                Using cmd As New SqlCommand(Query, conn)
                    Using adapter As New SqlDataAdapter(cmd)
                        Dim dt As New DataTable()
                        adapter.Fill(dt)
                        TenderDGV.DataSource = dt
                        TenderDGV.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                        TenderDGV.ReadOnly = True
                        TenderDGV.AllowUserToAddRows = False
                    End Using
                End Using
            End Using
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠Σφάλμα κατά την ανάγνωση στοιχείων από τον SQL " & ex.Message, Color.LightCoral)
        End Try
    End Sub

    Private Sub TenderDGV_SelectionChanged(sender As Object, e As EventArgs) Handles TenderDGV.SelectionChanged
        If TenderDGV.SelectedRows.Count >= 1 Then
            DeleteSelectedRecords.Enabled = True
        Else
            DeleteSelectedRecords.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Soft-deletes one tender by setting Active to 0 and stamping DeactivatedAt. No return type is
    ''' declared, so the Boolean comes back as Object and the caller converts it with CBool.
    ''' </summary>
    Public Function DeactivateTenderByID(ByVal connectionString As String, ByVal tenderID As Integer)
        Dim Results As Boolean = False
        ' Because of the Active = 1 condition, a row that is already inactive is updated zero
        ' times and the call still returns True.
        Dim Query As String = "UPDATE [TenderTable] SET Active = 0, DeactivatedAt = GETDATE() WHERE TenderID = @TenderID AND Active = 1;"
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Dim SqlTransaction As SqlTransaction = conn.BeginTransaction()
                Try

                    Using cmd As New SqlCommand(Query, conn, SqlTransaction)
                        cmd.Parameters.AddWithValue("@TenderID", tenderID)
                        cmd.ExecuteNonQuery()
                    End Using

                    SqlTransaction.Commit()
                    Results = True
                Catch ex As Exception
                    ' The rollback undoes the update, and Throw passes the error to the outer
                    ' Catch, which writes it to the status label and returns False.
                    SqlTransaction.Rollback()
                    Results = False
                    Throw
                End Try
            End Using
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Σφάλμα κατά την διαγραφή του ID : " & tenderID.ToString & " από τον πίνακα οχημάτων διαγωνισμού : " & ex.Message, Color.LightCoral)
            Results = False
        End Try

        Return Results
    End Function


    ''' <summary>
    ''' Asks for confirmation, logs the prompt text whatever the answer, then deactivates the
    ''' selected rows in turn and stops at the first failure.
    ''' </summary>
    Private Sub DeleteSelectedRecords_Click(sender As Object, e As EventArgs) Handles DeleteSelectedRecords.Click
        Dim RecordCount As Integer
        Dim Prompt As MsgBoxResult
        Dim AllCompleted As Boolean = True
        Dim WarningBody As String = String.Empty
        RecordCount = TenderDGV.SelectedRows.Count
        WarningBody = "Έχει γίνει επιλογή για διαγραφή " & RecordCount.ToString & If(RecordCount = 1, " εγγραφής", " εγγραφών") &
            " από τον πίνακα οχημάτων διαγωνισμού . " &
            vbNewLine & vbNewLine &
            "Επιβεβαιώστε τις εγγραφές που θα διαγραφούν." &
                vbNewLine & vbNewLine &
            "Πατήστε OK για να εκκινήσει η διαδικασία ή Ακύρωση για να σταματήσετε την διαδικασία."

        Prompt = MsgBox(WarningBody, vbCritical + vbOKCancel, "Επιλογή από τον χρήστη")

        'logging user`s choice
        LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeleteTenderCars.ToString, WarningBody)
        If Prompt = vbOK Then

            ' Detached while rows are deactivated and the grid is reloaded, so those selection
            ' changes don't toggle the delete button; it is attached again at the end.
            RemoveHandler TenderDGV.SelectionChanged, AddressOf TenderDGV_SelectionChanged
            UpdateStatusLabel(1, "Διαγραφή " & If(RecordCount = 1, " εγγραφής", " εγγραφών") & " ... παρακαλώ περιμένετε", Color.Azure)
            ' Lets the form paint the "please wait" status before the database calls block the UI
            ' thread.
            Application.DoEvents()

            If RecordCount > 0 Then
                For Each row As DataGridViewRow In TenderDGV.SelectedRows
                    Dim TenderID As Integer = Convert.ToInt32(row.Cells("TenderID").Value)
                    ' When a deactivation fails, AllCompleted stays False and the remaining rows
                    ' are skipped, so only rows before the failure are deactivated.
                    If AllCompleted Then
                        AllCompleted = CBool(DeactivateTenderByID(My.Settings.VehicleStatsConnectionString, TenderID))

                        If AllCompleted = False Then
                            UpdateStatusLabel(1, "⚠ Σφάλμα κατά την διαγραφή του ID : " & TenderID.ToString & " από τον πίνακα οχημάτων διαγωνισμού . H Διαδικασία διαγραφής σταμάτησε .", Color.LightCoral)
                            LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.DeleteTenderCars.ToString, "Σφάλμα κατά την διαγραφή του ID : " & TenderID.ToString & " από τον πίνακα οχημάτων διαγωνισμού . H Διαδικασία διαγραφής σταμάτησε .")
                        End If
                    End If
                Next

                If AllCompleted Then
                    If RecordCount = 1 Then
                        UpdateStatusLabel(1, "✔ Η επιλεγμένη εγγραφή έχει διαγραφεί με επιτυχία.", Color.LightGreen)
                    Else
                        UpdateStatusLabel(1, "✔ Όλες οι επιλεγμένες εγγραφές έχουν διαγραφεί με επιτυχία.", Color.LightGreen)
                    End If
                End If
                ' The grid is reloaded after a failure too, so rows that were already deactivated
                ' drop out of the list.
                LoadTenderTableIntoGrid(My.Settings.VehicleStatsConnectionString)
            End If
            AddHandler TenderDGV.SelectionChanged, AddressOf TenderDGV_SelectionChanged
            ' Called by hand after the handler is attached again, so the delete button matches the
            ' reloaded grid's selection.
            TenderDGV_SelectionChanged(TenderDGV, EventArgs.Empty)
        End If

    End Sub

End Class
