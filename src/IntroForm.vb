Imports System.Data.SqlClient
Imports System.Reflection

Public Class IntroForm
    ''' <summary>
    ''' Starts True and is set False only when the admin cancels the download prompt. Every block in
    ''' ExecuteIntroShownTasks checks it, so after one Cancel any later run (another seven clicks)
    ''' skips the upgrade steps and the prompt.
    ''' </summary>
    Private CanContinue As Boolean = True
    ''' <summary>
    ''' Counts clicks on the version label toward the seven that trigger admin mode. It resets to 0
    ''' on every seventh click.
    ''' </summary>
    Private verClickCount As Integer = 0
    Private Sub ButtonEnter_Click(sender As Object, e As EventArgs) Handles ButtonEnter.Click
        ' The intro form stays open underneath while the main form is shown modally, and it
        ' regains control when that form closes.
        MainForm.ShowDialog()
    End Sub
    Private Sub ExitButton_Click(sender As Object, e As EventArgs) Handles ExitButton.Click
        Me.Close()
    End Sub
    Private Sub ButtonLoadMinistryData_Click(sender As Object, e As EventArgs) Handles ButtonLoadMinistryData.Click
        LoadNewDataForm.ShowDialog()
    End Sub
    ''' <summary>
    ''' The only shown caller is EnableAdminMode. It runs version-gated database upgrade routines,
    ''' writes a Greek success or failure line for each one into memo, and then offers the admin a
    ''' SQL download.
    ''' </summary>
    Private Sub ExecuteIntroShownTasks()
        Dim GotResult As Boolean = True
        Dim Error_Message As String = String.Empty
        ' GotResult records whether the Allrev table exists. Its only use is as the argument to
        ' DownloadExtractAndLoadToSQL further down.
        If TableExists(My.Settings.VehicleStatsConnectionString, "Allrev") Then
            GotResult = True
        Else
            GotResult = False
        End If
        If Me.CanContinue Then
            If New Version(Application.ProductVersion) = New Version("1.0.0.26") Then
                ' Error_Message is passed to each routine in turn as the same variable, and each
                ' failure line appends whatever it holds after that call.
                If EnsureCreateXLSForGrapphReportSP(My.Settings.VehicleStatsConnectionString, Error_Message) Then
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSP δημιουργήθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSP δεν δημιουργήθηκε λόγω προβλήματος " & Error_Message & vbCrLf
                End If
                If EnsureCreateXLSForGrapphWithLocationCodesReportSP(My.Settings.VehicleStatsConnectionString, Error_Message) Then
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphWithLocationCodesReportSP δημιουργήθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphWithLocationCodesReportSP δεν δημιουργήθηκε λόγω προβλήματος " & Error_Message & vbCrLf
                End If
            End If
        End If
        If Me.CanContinue Then
            If New Version(Application.ProductVersion) >= New Version("1.0.0.27") Then
                If ResetModelAlteringRulesBasedOnFuelTable(My.Settings.VehicleStatsConnectionString, Error_Message) Then
                    memo.Text &= "Η διαδικασία ResetModelAlteringRulesBasedOnFuelTable εκτελέσθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία ResetModelAlteringRulesBasedOnFuelTable δεν εκτελέσθηκε λόγω προβλήματος " & Error_Message & vbCrLf
                End If
                If EnsureCreateXLSForGrapphReportSPV2(My.Settings.VehicleStatsConnectionString, Error_Message) Then
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSPV2 εκτελέσθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateXLSForGrapphReportSPV2 δεν εκτελέσθηκε λόγω προβλήματος " & Error_Message & vbCrLf
                End If
            End If
        End If
        If Me.CanContinue Then
            If New Version(Application.ProductVersion) >= New Version("1.0.0.28") Then
                If EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP(My.Settings.VehicleStatsConnectionString, Error_Message) Then
                    memo.Text &= "Η διαδικασία EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP εκτελέσθηκε επιτυχώς." & vbCrLf
                Else
                    memo.Text &= "Η διαδικασία EnsureCreateOrAlterInsertDataFromDailyTaxToAllRevsSP δεν εκτελέσθηκε λόγω προβλήματος " & Error_Message & vbCrLf
                End If
            End If
        End If
        ' IsAdmin is always True when reached through EnableAdminMode, so here the colour is
        ' always set to green.
        If Me.CanContinue = True And IsAdmin = True Then
            VerNumber.BackColor = If(IsAdmin, Color.Green, Color.Transparent)
            ' MessageBoxDefaultButton.Button2 makes Cancel the default, so pressing Enter declines
            ' the download.
            Dim MSGResult As DialogResult = MessageBox.Show("Ενδιαφέρεσαι να ψάξω εαν υπάρχει νέα έκδοση για SQL πίνακες και να την κατεβάσω ?", "Επιλογή από τον χρήστη", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If MSGResult = DialogResult.OK Then
                memo.Visible = True
                DownloadExtractAndLoadToSQL(GotResult)
                ' Messagelog is appended to memo only after DownloadExtractAndLoadToSQL returns.
                memo.Text &= Messagelog
            ElseIf MSGResult = DialogResult.Cancel Then
                Me.CanContinue = False
                memo.Visible = True
                memo.Text &= "Δεν επιλέχθηκε κατέβασμα." & vbCrLf
            End If
            Me.Update()
        End If
    End Sub
    ''' <summary>
    ''' Matches the name in INFORMATION_SCHEMA.TABLES across all schemas, passing the name as a
    ''' parameter. Any exception, such as an unreachable server or a bad connection string, yields
    ''' False. As a result, callers cannot tell a missing table from a failed connection, which is
    ''' why IntroForm_Load follows a False with CheckSQLConnection.
    ''' </summary>
    Public Function TableExists(ByVal connectionString As String, ByVal tableName As String) As Boolean
        Dim query As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @TableName;"

        Try
            Using connection As New SqlConnection(connectionString)
                Using command As New SqlCommand(query, connection)
                    command.Parameters.AddWithValue("@TableName", tableName)
                    connection.Open()

                    ' COUNT(*) comes back as a boxed integer. Convert.ToInt32 unboxes it, so 1 or
                    ' more means found.
                    Return Convert.ToInt32(command.ExecuteScalar()) > 0 ' If the count is greater than 0, table exists
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub ButtonUtilities_Click(sender As Object, e As EventArgs) Handles ButtonUtilities.Click
        ' The utilities form is sized to match this form before it is shown modally.
        UtilitiesForm.Width = Me.Width
        UtilitiesForm.Height = Me.Height
        UtilitiesForm.ShowDialog()
    End Sub
    Private Sub VerNumber_Click(sender As Object, e As EventArgs) Handles VerNumber.Click
        verClickCount += 1
        ' Example: clicks one to six only increment the counter. The seventh resets it to 0 and
        ' calls EnableAdminMode only if IsAdmin is set, so a non-admin gets nothing and must click
        ' seven more times.
        If verClickCount >= 7 Then
            verClickCount = 0
            ' Only a PC that the start found in AdminRights (or a database without that table) enters admin mode.
            If IsAdmin Then EnableAdminMode()
        End If
    End Sub
    Private Sub EnableAdminMode()
        MessageBox.Show("Admin mode activated!")
        ' When called from VerNumber_Click, IsAdmin is already True, so this assignment does not
        ' change it there.
        IsAdmin = True
        ExecuteIntroShownTasks()
    End Sub

    Private Sub memo_Click(sender As Object, e As EventArgs) Handles memo.Click

    End Sub


    ''' <summary>
    ''' Because this is Async Sub, each Await hands control back to the message loop, and the form
    ''' can appear and fire Shown before this handler finishes. The steps run in order: title,
    ''' local/Azure icon, firewall check, admin rights, SQL check, logging setup, then the
    ''' vacation-data check.
    ''' </summary>
    Private Async Sub IntroForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' ==== UI initial state ====
        Dim GotResult As Boolean = True
        Dim PCName As String = System.Environment.MachineName
        Dim canProceed As Boolean = True
        Dim Error_Message As String = String.Empty
        Dim assemblyVersion = Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = "Version : " & assemblyVersion.Major.ToString() & "." & assemblyVersion.Minor.ToString() & "." & assemblyVersion.Build.ToString & "." & assemblyVersion.Revision.ToString
        Me.AppName.Text = "Vehicle Stats "
        VerNumber.Text = Me.Text
        Me.memo.Visible = False
        ' The server type only selects the icon here; the firewall check below runs whatever this
        ' returns.
        ISConnectedToAzure = IsAzureSql(My.Settings.VehicleStatsConnectionString)
        If ISConnectedToAzure Then
            Me.LocalOrAzure.BackgroundImage = My.Resources.azure_873107
        Else
            Me.LocalOrAzure.BackgroundImage = My.Resources.sql_server_5968306
        End If
        ' ==== Azure SQL firewall check ====
        Dim result As DbAccessResult = AzureSqlAccess.CheckAzureSqlAccess(
        My.Settings.VehicleStatsConnectionString,
        "azurevehiclestats")

        ' Only the firewall-blocked status leads to the registration prompt. Every other status
        ' sets canProceed True and leaves reachability to the SQL checks further down.
        If result.Status = DbAccessStatus.BlockedByAzureSqlFirewall Then
            Dim msg As String = "Η IP σου δεν είναι εγγεγραμμένη στο Azure firewall." _
                            & If(result.ClientIp <> "", vbCrLf & "Detected IP: " & result.ClientIp, "") _
                            & vbCrLf & vbCrLf _
                            & "Παρακαλώ επίλεξε το κουμπί ΟΚ ώστε να γίνει προσπάθεια εγγραφής."
            Dim dr As DialogResult =
            MessageBox.Show(msg,
                            "Access blocked",
                            MessageBoxButtons.OKCancel,
                            MessageBoxIcon.Warning,
                            MessageBoxDefaultButton.Button1)
            ' OK attempts to register the current IP; Cancel leaves the buttons disabled.
            If dr.Equals(DialogResult.OK) Then
                Try
                    Me.Cursor = Cursors.WaitCursor
                    VerNumber.Text = "Παρακαλώ περιμένετε..."
                    ' Refresh repaints the label immediately, so the wait text is visible before
                    ' the first Await.
                    VerNumber.Refresh()
                    Await Task.Delay(1000)
                    Application.DoEvents()
                    ' Success is judged only by the absence of an exception. The returned text is
                    ' shown only in the failure message of the Catch block.
                    Error_Message = Await UpdateIpToAzureFirewallModule.UpdateFirewallAsync()
                    ' A fixed three-second pause runs before the success message is shown.
                    Await Task.Delay(3000)
                    MessageBox.Show("Η τρέχουσα IP σου , έχει επιτυχώς καταχωρηθεί στο Azure Firewall.",
                                    "Επιτυχία καταχώρησης",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                    Me.Cursor = Cursors.Default
                    Application.DoEvents()
                    VerNumber.Text = Me.Text
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    VerNumber.Text = Me.Text
                    MessageBox.Show("Αποτυχία ανανέωσης IP." & vbCrLf & ex.Message & vbCrLf & Error_Message)
                    ' Startup is blocked whichever button the user picks in the next dialog. OK
                    ' additionally opens the portal URL from the access check.
                    canProceed = False
                    Dim failMsg As String = "H IP σου δεν έχει καταχωρήθεί στο Azure Portal." _
                            & If(result.ClientIp <> "", vbCrLf & "Detected IP: " & result.ClientIp, "") _
                            & vbCrLf & vbCrLf _
                            & "Παρακαλώ επισκέψου το Azure Portal -> Sql Server -> Networking -> Set Server Firewall και πρόσθεσε την τρέχουσα IP σου."
                    If MessageBox.Show(failMsg, "Αποτυχία πρόσβασης", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then
                        AzureSqlAccess.OpenUrl(result.PortalUrl)
                        canProceed = False
                    End If
                End Try
            Else
                canProceed = False
            End If
        Else
            canProceed = True
        End If
        ' The buttons reflect the firewall outcome first and are set again below once the SQL
        ' checks have run.
        Me.ButtonLoadMinistryData.Enabled = canProceed
        Me.ButtonEnter.Enabled = canProceed
        Me.ButtonUtilities.Enabled = canProceed
        ' ==== Admin rights and SQL connection check ====
        If canProceed Then
            Me.LocalOrAzure.BackgroundImageLayout = ImageLayout.Zoom

            ' If the AdminRights table exists, rights come from it. Otherwise a reachable server
            ' with no such table makes every PC an admin.
            If TableExists(My.Settings.VehicleStatsConnectionString, "AdminRights") Then
                Dim err As String = String.Empty
                AdminRightsDT = GetDataTableBySendingACommand("SELECT * FROM [AdminRights] WHERE FullAccess = 1", err)
                If Not String.IsNullOrEmpty(err) Then
                    MessageBox.Show(
                    "Σφάλμα κατά την ανάκτηση των δικαιωμάτων διαχειριστή." & vbCrLf & vbCrLf & err,
                    "SQL Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
                    canProceed = False
                Else
                    ' Both names are trimmed and upper-cased before comparing. Example: a stored "
                    ' pc01 " matches machine name "PC01".
                    IsAdmin = AdminRightsDT.AsEnumerable().Any(Function(row) row.Field(Of String)("PCName").Trim().ToUpper().Trim() = PCName.ToUpper.Trim())
                    VerNumber.ForeColor = If(IsAdmin, Color.Green, Color.Black)
                End If
            ElseIf CheckSQLConnection(My.Settings.VehicleStatsConnectionString) Then
                ' GotResult = False marks the path with no rights table. It skips the repeat
                ' connection check and the logging setup below, but the vacation-data check still
                ' runs.
                GotResult = False
                canProceed = True
                IsAdmin = True ' no admin rights table,
                VerNumber.ForeColor = If(IsAdmin, Color.Green, Color.Black)
            End If
            ' GotResult stays True both when AdminRights was found and when neither the table nor
            ' the server answered. In the second case this check fails and shows the SQL error.
            If GotResult Then
                If CheckSQLConnection(My.Settings.VehicleStatsConnectionString) Then
                    canProceed = True
                Else
                    MessageBox.Show("Ο SQL Server δεν ανταποκρίνεται" & vbCrLf & vbCrLf &
                    "Δεν μπορεί να γίνει εκκίνηση της εφαρμογής.",
                    "SQL Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    canProceed = False
                End If
            End If
            Me.ButtonLoadMinistryData.Enabled = canProceed
            Me.ButtonEnter.Enabled = canProceed
            Me.ButtonUtilities.Enabled = canProceed
            If GotResult Then
                If canProceed Then
                    UserAppDataPath = Application.UserAppDataPath
                    ' ==== Logging ====
                    LoggingRepositoryObject = New LoggingRepositoryClass(My.Settings.VehicleStatsConnectionString)
                    ' The column lengths of the logging table are read once here and kept in a
                    ' shared dictionary.
                    LoggingCommandsAndActionsDictionary = GetColumnMaxLengths("[LoggingCommandsAndActions]")
                    ' The public IP is awaited before the log entry, whose text states that the IP
                    ' has been recorded.
                    PublicIp = Await GetPublicIpAsync()
                    LoggingRepositoryObject.LogMessage(DateTime.Now, LoggingReferenceCode.IntroApplicationLoadedForm.ToString, "Φορτώθηκε η Intro Form και έχει γραφτεί η IP.")
                    SettingsObject = New SettingsClass
                    ToolTip.SetToolTip(Me.ExitButton, "Exit Form")
                End If
            End If
            If canProceed Then
                ' Runs whenever startup may proceed, including the path with no AdminRights table.
                CheckNextYearVacationData()
            End If
        End If
        ' ==== Update UI after async work ====
        Application.DoEvents()
        Me.Refresh()

        ' Short delay
        Await Task.Delay(500)

    End Sub
    Private Async Sub IntroForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Shown fetches the public IP independently of Load and may run while Load is still
        ' awaiting. Both handlers write PublicIp, and an empty result is displayed as "N/A".
        PublicIp = Await GetPublicIpAsync()
        If PublicIp <> String.Empty Then
            IP.Text = PublicIp
        Else
            IP.Text = "N/A"
        End If
    End Sub

End Class
