Imports System.Data.SqlClient

Public Class IntroForm
    ''' <summary>
    ''' Starts True and is only ever cleared by failures found in Load or by the user cancelling the
    ''' download prompt; it gates the buttons and every step in ExecuteIntroShownTasks.
    ''' </summary>
    Private CanContinue As Boolean = True
    ''' <summary>
    ''' Counts clicks on the version label toward the seven-click admin gesture.
    ''' </summary>
    Private verClickCount As Integer = 0

#Region "Form Events"
    ''' <summary>
    ''' Opens MainForm modally, so this form stays blocked until MainForm closes.
    ''' </summary>
    Private Sub ButtonEnter_Click(sender As Object, e As EventArgs) Handles ButtonEnter.Click

        MainForm.ShowDialog()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles ExitButton.Click
        Me.Close()
    End Sub

    ' Handles the Click event for the ButtonLoadMinistryData button
    Private Sub ButtonLoadMinistryData_Click(sender As Object, e As EventArgs) Handles ButtonLoadMinistryData.Click
        LoadNewDataForm.ShowDialog()
    End Sub

#End Region
    ''' <summary>
    ''' Decides whether the app may proceed (CanContinue) and whether this PC is admin, then sets up
    ''' the shared WorkingModule objects that later forms and Shown depend on.
    ''' </summary>
    Private Sub IntroForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim bShowAdmin As Boolean = True
        Dim Env As String = System.Environment.MachineName


        ' Get the current assembly
        Dim currentAssembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' Get the version of the current assembly
        Dim version As System.Version = currentAssembly.GetName().Version

        ' Set the form text to the version
        Me.Text = "Version : " & version.Major.ToString & "." & version.Minor.ToString & "." & version.Build.ToString & "." & version.Revision.ToString

        AppName.Text = "Vehicle Stats "
        ' The label shows the same version string that was put in the title bar.
        VerNumber.Text = Me.Text
        memo.Visible = False

        ' Check if the connection string is Azure SQL
        WorkingModule.ISConnectedToAzure = WorkingModule.IsAzureSql(My.Settings.VehicleStatsConnectionString)
        If WorkingModule.ISConnectedToAzure Then
            LocalOrAzure.BackgroundImage = My.Resources.Resources.azure_873107
        Else
            LocalOrAzure.BackgroundImage = My.Resources.Resources.sql_server_5968306
        End If
        LocalOrAzure.BackgroundImageLayout = ImageLayout.Zoom


        ' TableExists returns False on any exception, so an unreachable server also lands in the
        ' ElseIf branch, fails the connection check there, and then fails again at the bShowAdmin
        ' check below.
        If TableExists(My.Settings.VehicleStatsConnectionString, "AdminRights") = True Then

            Dim errorSQLMessage As String = String.Empty
            ' Only rows with FullAccess = 1 are loaded, so a PC listed without full access is not
            ' treated as admin.
            WorkingModule.AdminRightsDT = WorkingModule.GetDataTableBySendingACommand("SELECT * FROM [AdminRights] WHERE FullAccess = 1", errorSQLMessage)

            If Not String.IsNullOrEmpty(errorSQLMessage) Then
                MessageBox.Show("Σφάλμα κατά την ανάκτηση των δικαιωμάτων διαχειριστή." & vbCrLf & vbCrLf & errorSQLMessage, "SQL Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                CanContinue = False
            Else
                ' Both the stored PCName and the machine name are trimmed and upper-cased, so a
                ' row value "pc01 " matches a machine named PC01.
                WorkingModule.IsAdmin = WorkingModule.AdminRightsDT.AsEnumerable().Any(Function(row) row.Field(Of String)("PCName").ToString.Trim().ToUpper().ToString.Trim() = Env.ToUpper().ToString.Trim())
                VerNumber.ForeColor = If(WorkingModule.IsAdmin, Color.Green, Color.Black)
            End If
        ElseIf WorkingModule.CheckSQLConnection(My.Settings.VehicleStatsConnectionString) Then
            bShowAdmin = False
            CanContinue = True
            WorkingModule.IsAdmin = True
            VerNumber.ForeColor = If(WorkingModule.IsAdmin, Color.Green, Color.Black)
        End If

        If bShowAdmin Then
            Dim bIsSQLConnected As Boolean = WorkingModule.CheckSQLConnection(My.Settings.VehicleStatsConnectionString)
            If bIsSQLConnected Then
                CanContinue = True
            Else
                MessageBox.Show("Ο SQL Server δεν ανταποκρίνεται" & vbCrLf & vbCrLf & "Δεν μπορεί να γίνει εκκίνηση της εφαρμογής.", "SQL Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                CanContinue = False
            End If
        End If


        ' All three buttons follow the single CanContinue outcome.
        ButtonLoadMinistryData.Enabled = CanContinue
        ButtonEnter.Enabled = CanContinue
        ButtonUtilities.Enabled = CanContinue

        If bShowAdmin Then
            If CanContinue = True Then

                ' These shared objects are created before Shown runs, so the log call there finds
                ' a repository on this path.
                WorkingModule.UserAppDataPath = Application.UserAppDataPath
                WorkingModule.LoggingRepositoryObject = New LoggingRepositoryClass(My.Settings.VehicleStatsConnectionString)
                WorkingModule.SettingsObject = New SettingsClass

                ToolTip.SetToolTip(ExitButton, "Exit Form")
                ' Loads the column length limits of the logging table into a shared dictionary.
                WorkingModule.LoggingCommandsAndActionsDictionary = GetColumnMaxLengths("[VehicleStats].[dbo].[LoggingCommandsAndActions]")
            End If
        End If


        ' Flushes pending messages and repaints, then blocks the UI thread for 500 ms; Load is
        ' still running, so the form appears only after this pause.
        Application.DoEvents()
        Me.Refresh()
        Task.Delay(500).Wait()
    End Sub

    ''' <summary>
    ''' Shown fires after Load finishes; being Async Sub, the handler returns at the Await and
    ''' resumes once the public IP lookup completes.
    ''' </summary>
    Private Async Sub IntroForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        WorkingModule.PublicIp = Await GetPublicIpAsync()
        ' VB string comparison treats Nothing as equal to String.Empty, so a Nothing result also
        ' shows N/A.
        If WorkingModule.PublicIp <> String.Empty Then
            IP.Text = WorkingModule.PublicIp
        Else
            IP.Text = "N/A"
        End If

        ' The null-conditional call skips logging when Load did not create the repository, as on
        ' the no-AdminRights path or when the server could not be reached.
        LoggingRepositoryObject?.LogMessage(Date.Now, WorkingModule.LoggingReferenceCode.IntroApplicationLoadedForm.ToString, "Φορτώθηκε η Intro Form και έχει γραφτεί η IP.")
    End Sub

    ''' <summary>
    ''' Runs schema and data maintenance steps keyed to the product version, collecting results in
    ''' memo, then offers the admin the SQL download; it is invoked from EnableAdminMode.
    ''' </summary>
    Private Sub ExecuteIntroShownTasks()
        Dim bWantAppDownload As Boolean = True
        Dim ErrMsg As String = String.Empty

        ' Check for Allrev table existence
        If TableExists(My.Settings.VehicleStatsConnectionString, "Allrev") Then
            bWantAppDownload = True
        Else
            bWantAppDownload = False
        End If

        If CanContinue Then
            If (New Version(Application.ProductVersion) = New Version("1.0.0.26")) Then
                ' The same ErrMsg variable is passed to every step and never cleared between them.
                If ThingsToBeAddedModule.EnsureCreateXLSForGrapphReportSP(My.Settings.VehicleStatsConnectionString, ErrMsg) Then
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSP δημιουργήθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSP δεν δημιουργήθηκε λόγω προβλήματος " & ErrMsg & vbCrLf
                End If

                If ThingsToBeAddedModule.EnsureCreateXLSForGrapphWithLocationCodesReportSP(My.Settings.VehicleStatsConnectionString, ErrMsg) Then
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphWithLocationCodesReportSP δημιουργήθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphWithLocationCodesReportSP δεν δημιουργήθηκε λόγω προβλήματος " & ErrMsg & vbCrLf
                End If
            End If
        End If

        If CanContinue Then
            If (New Version(Application.ProductVersion) >= New Version("1.0.0.27")) Then
                If ThingsToBeAddedModule.ResetModelAlteringRulesBasedOnFuelTable(My.Settings.VehicleStatsConnectionString, ErrMsg) Then
                    memo.Text &= "Η διαδικασία ResetModelAlteringRulesBasedOnFuelTable εκτελέσθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία ResetModelAlteringRulesBasedOnFuelTable δεν εκτελέσθηκε λόγω προβλήματος " & ErrMsg & vbCrLf
                End If

                If ThingsToBeAddedModule.EnsureCreateXLSForGrapphReportSPV2(My.Settings.VehicleStatsConnectionString, ErrMsg) Then
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSPV2 εκτελέσθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSPV2 δεν εκτελέσθηκε λόγω προβλήματος " & ErrMsg & vbCrLf
                End If

            End If
        End If

        If CanContinue Then
            If (New Version(Application.ProductVersion) >= New Version("1.0.0.28")) Then
                If ThingsToBeAddedModule.EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP(My.Settings.VehicleStatsConnectionString, ErrMsg) Then
                    memo.Text &= "Η διαδικασία EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP εκτελέσθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP δεν εκτελέσθηκε λόγω προβλήματος " & ErrMsg & vbCrLf
                End If

            End If
        End If

        ' Inside this branch IsAdmin is True, so the label background below is always set to
        ' green.
        If CanContinue And WorkingModule.IsAdmin Then

            VerNumber.BackColor = If(WorkingModule.IsAdmin, Color.Green, Color.Transparent)

            Dim result As DialogResult = MessageBox.Show("Ενδιαφέρεσαι να ψάξω εαν υπάρχει νέα έκδοση για SQL πίνακες και να την κατεβάσω ?", "Επιλογή από τον χρήστη", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

            If result = DialogResult.OK Then

                memo.Visible = True
                ' memo.Text is replaced by the module's log here, dropping the step results
                ' appended above.
                ProStartModule.DownloadExtractAndLoadToSQL(bWantAppDownload)
                memo.Text = ProStartModule.Messagelog

            ElseIf result = DialogResult.Cancel Then
                ' Once cancelled, CanContinue stays False, so any later run of this method skips
                ' every step.
                CanContinue = False
                memo.Visible = True
                memo.Text &= "Δεν επιλέχθηκε κατέβασμα." & vbCrLf

            End If

            Me.Update()
        End If

    End Sub
    ''' <summary>
    ''' Counts matching names in INFORMATION_SCHEMA.TABLES across all schemas; any error, including
    ''' a failed connection, yields False, so callers cannot tell a missing table from an
    ''' unreachable server.
    ''' </summary>
    Public Function TableExists(connectionString As String, tableName As String) As Boolean
        Dim query As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @TableName;"

        Try
            Using connection As New SqlConnection(connectionString)
                Using command As New SqlCommand(query, connection)
                    command.Parameters.AddWithValue("@TableName", tableName)

                    connection.Open()

                    Dim result As Integer = Convert.ToInt32(command.ExecuteScalar())

                    ' If the count is greater than 0, the table exists; otherwise, it does not
                    Return result > 0
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles ButtonUtilities.Click
        ' UtilitiesForm takes this form's current size before being shown modally.
        UtilitiesForm.Width = Me.Width
        UtilitiesForm.Height = Me.Height
        UtilitiesForm.ShowDialog()
    End Sub
    Private Sub VerNumber_Click(sender As Object, e As EventArgs) Handles VerNumber.Click
        verClickCount += 1
        ' The counter resets on the seventh click whether or not the PC is admin, so a non-admin
        ' user's clicks simply start counting again.
        If verClickCount >= 7 Then
            verClickCount = 0 ' Reset the counter
            ' Only a PC that the start found in AdminRights (or a database without that table) enters admin mode.
            If IsAdmin Then EnableAdminMode()
        End If
    End Sub

    Private Sub EnableAdminMode()
        ' Enable admin mode here
        MessageBox.Show("Admin mode activated!")
        IsAdmin = True
        ' Re-runs the maintenance and download sequence each time the gesture succeeds.
        ExecuteIntroShownTasks()

    End Sub

    Private Sub memo_Click(sender As Object, e As EventArgs) Handles memo.Click

    End Sub
End Class
