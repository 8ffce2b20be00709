' Sets up the main window's toolbar checkboxes and their order, handles a few toolbar and calendar
' actions, fetches newly available vehicles through a stored procedure, and drives rule validation
' over the NewDataAVGView grid. InitializeToolStrip can be called repeatedly: it removes handlers
' before adding them and reuses hosts found by name, so nothing is duplicated. RunValidations
' loads lookup dictionaries and rule sets, then validates every grid row or a single row. During a
' full pass it suspends painting and the DataBindingComplete handler, and restores both in
' Finally. The result is kept in DoesTheRuleCodeIsBeenExecuted, which enables or disables
' ToolStripUpdateAllRev and ToolStripRefresh.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub InitializeToolStrip()
        ' ViewRecordsNeededForCorrelationsCHK 
        Me.ViewRecordsNeededForCorrelationsCHK.Text = "Εμφάνιση Ταξινομήσεων"
        Me.ViewRecordsNeededForCorrelationsCHK.AutoSize = True
        ' Starts checked but disabled, so the user cannot clear it until other code enables it.
        Me.ViewRecordsNeededForCorrelationsCHK.Enabled = False
        Me.ViewRecordsNeededForCorrelationsCHK.Checked = True

        ' SelectAllCHK
        Me.SelectAllCHK.Text = "Επιλογή όλων των εγγραφών"
        Me.SelectAllCHK.AutoSize = True
        Me.SelectAllCHK.Enabled = True
        Me.SelectAllCHK.Checked = False

        ' PreSelectRunRulesCHK
        Me.PreSelectRunRulesCHK.Text = "Αυτόματη εκτέλεση κανόνων."
        Me.PreSelectRunRulesCHK.AutoSize = True
        Me.PreSelectRunRulesCHK.Enabled = True
        Me.PreSelectRunRulesCHK.Checked = True

        ' Both start disabled; ToolStripUpdateAllRev is enabled again only by RunValidations after
        ' a successful pass.
        Me.ToolStripUpdateAllRev.Enabled = False
        Me.ExecuteRules.Enabled = False
        Me.ExecuteRules.BackColor = Control.DefaultBackColor

        ' ------------------------------------------------------------
        ' Prevent duplicate event subscriptions
        RemoveHandler Me.ViewRecordsNeededForCorrelationsCHK.CheckedChanged, AddressOf ViewRecordsNeededForCorrelationsCHK_CheckedChanged
        ' RemoveHandler on a handler that is not attached does nothing, so removing first and then
        ' adding leaves exactly one subscription however many times this method runs.
        AddHandler Me.ViewRecordsNeededForCorrelationsCHK.CheckedChanged, AddressOf ViewRecordsNeededForCorrelationsCHK_CheckedChanged

        RemoveHandler Me.SelectAllCHK.CheckedChanged, AddressOf SelectAllCHK_CheckedChanged
        AddHandler Me.SelectAllCHK.CheckedChanged, AddressOf SelectAllCHK_CheckedChanged
        ' ------------------------------------------------------------

        ' Add ToolStripControlHosts only once and maintain order relative to ToolStripSeparator
        Dim selectAllCHKHost As ToolStripControlHost = TryCast(MainToolStrip.Items("SelectAllCHK"), ToolStripControlHost)
        ' The lookup by Name key returns Nothing when absent; the new host gets the same Name, so
        ' a later call finds it instead of adding a second host for the same checkbox.
        If selectAllCHKHost Is Nothing Then
            selectAllCHKHost = New ToolStripControlHost(Me.SelectAllCHK)
            selectAllCHKHost.Name = "SelectAllCHK"
            ' Add appends to the end of the strip; the reorder blocks below move the host into
            ' place.
            MainToolStrip.Items.Add(selectAllCHKHost)
        End If

        Dim preSelectRunRulesCHKHost As ToolStripControlHost = TryCast(MainToolStrip.Items("PreSelectRunRulesCHK"), ToolStripControlHost)
        If preSelectRunRulesCHKHost Is Nothing Then
            preSelectRunRulesCHKHost = New ToolStripControlHost(Me.PreSelectRunRulesCHK)
            preSelectRunRulesCHKHost.Name = "PreSelectRunRulesCHK"
            MainToolStrip.Items.Add(preSelectRunRulesCHKHost)
        End If

        Dim ViewRecordsNeededForCorrelationsCHKHost As ToolStripControlHost = TryCast(MainToolStrip.Items("ViewRecordsNeededForCorrelationsCHK"), ToolStripControlHost)
        If ViewRecordsNeededForCorrelationsCHKHost Is Nothing Then
            ViewRecordsNeededForCorrelationsCHKHost = New ToolStripControlHost(Me.ViewRecordsNeededForCorrelationsCHK)
            ViewRecordsNeededForCorrelationsCHKHost.Name = "ViewRecordsNeededForCorrelationsCHK"
            MainToolStrip.Items.Add(ViewRecordsNeededForCorrelationsCHKHost)
        End If


        ' ------------------------------------------------------------
        ' Reorder controls in MainToolStrip to appear after ToolStripSeparator
        Dim separatorIndex As Integer = MainToolStrip.Items.IndexOfKey("ToolStripSeparatorDynamicFeatures")
        ' IndexOfKey gives -1 when the separator is missing; SelectAll then stays where it is, but
        ' the next two blocks still chain the other hosts after it.
        If separatorIndex >= 0 Then
            Dim selectAllCHKHostCurrentIndex As Integer = MainToolStrip.Items.IndexOf(selectAllCHKHost)
            ' Example: separator at index 4 and host at 9, so the host is removed and inserted at
            ' 5, directly after the separator.
            If selectAllCHKHostCurrentIndex <> separatorIndex + 1 Then
                MainToolStrip.Items.Remove(selectAllCHKHost)
                MainToolStrip.Items.Insert(separatorIndex + 1, selectAllCHKHost)
            End If
        End If

        ' Move preSelectRunRulesCHKHost after selectAllCHKHost
        Dim selectAllCHKHostIndex As Integer = MainToolStrip.Items.IndexOf(selectAllCHKHost)
        If selectAllCHKHostIndex >= 0 Then
            Dim preSelectRunRulesCHKHostCurrentIndex As Integer = MainToolStrip.Items.IndexOf(preSelectRunRulesCHKHost)
            If preSelectRunRulesCHKHostCurrentIndex <> selectAllCHKHostIndex + 1 Then
                MainToolStrip.Items.Remove(preSelectRunRulesCHKHost)
                ' The index is read again after Remove because removing an item that sat before
                ' selectAllCHKHost shifts it down one: preSelect at 2 and SelectAll at 5 becomes
                ' SelectAll at 4, so the insert goes to 5, not 6.
                selectAllCHKHostIndex = MainToolStrip.Items.IndexOf(selectAllCHKHost)
                MainToolStrip.Items.Insert(selectAllCHKHostIndex + 1, preSelectRunRulesCHKHost)
            End If
        End If

        ' Move ViewRecordsNeededForCorrelationsCHKHost after preSelectRunRulesCHKHost
        Dim preSelectRunRulesCHKHostIndex As Integer = MainToolStrip.Items.IndexOf(preSelectRunRulesCHKHost)
        If preSelectRunRulesCHKHostIndex >= 0 Then
            Dim ViewRecordsNeededForCorrelationsCHKHostCurrentIndex As Integer = MainToolStrip.Items.IndexOf(ViewRecordsNeededForCorrelationsCHKHost)
            If ViewRecordsNeededForCorrelationsCHKHostCurrentIndex <> preSelectRunRulesCHKHostIndex + 1 Then
                MainToolStrip.Items.Remove(ViewRecordsNeededForCorrelationsCHKHost)
                ' Same re-read as above, for the same index shift after removal.
                preSelectRunRulesCHKHostIndex = MainToolStrip.Items.IndexOf(preSelectRunRulesCHKHost)
                MainToolStrip.Items.Insert(preSelectRunRulesCHKHostIndex + 1, ViewRecordsNeededForCorrelationsCHKHost)
            End If
        End If
        ' ------------------------------------------------------------

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Dim url As String = "Http : //webtao.yme.gov.gr:16004/?Coox=5&COER=6893&Coty=27C"

        Using client As New System.Net.WebClient()
            client.Headers(System.Net.HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 10.0; Win64; x64)" ' Add a user-agent header for compatibility
            ' The same Encoding decodes the downloaded string and is passed to WriteAllText, so
            ' the file is written in UTF-8.
            client.Encoding = System.Text.Encoding.UTF8 ' Use UTF-8 for download

            ' DownloadString runs synchronously, so the UI waits until the whole response has
            ' arrived.
            Dim fileContent As String = client.DownloadString(url) ' Download the file content

            ' Save the file with proper encoding
            System.IO.File.WriteAllText("C:\Users\devuser\source\repos\VehicleStats\@Instructions@\@PageGet@\6009-T7Z.html", fileContent, client.Encoding)
        End Using

    End Sub
    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub
    Private Sub CalendarDailyTax_DateSelected(sender As Object, e As System.Windows.Forms.DateRangeEventArgs) Handles CalendarDailyTax.DateSelected
        ' In a custom .NET format the "/" is replaced by the current culture's date separator, so
        ' the text can differ between cultures.
        btnCalendar.Text = e.Start.ToString("dd/MM/yyyy")
        ' The null-conditional call closes dd only when it is assigned.
        dd?.Close()
        _SelectedDateFromDailyTaxString = e.Start.ToString("dd/MM/yyyy")
        _SelectedDateFromDailyTax = e.Start
        ' Runs after both date fields are set, so HandleDailyTaxDate sees the new selection.
        HandleDailyTaxDate()
    End Sub
    ''' <summary>
    ''' ID 1 targets StatusLabel and ID 2 StatusSQLLabel; any other ID changes neither label but
    ''' still pumps messages.
    ''' </summary>
    Public Sub UpdateStatusLabel(ID As SByte, InputText As String, Optional SelectedColor As Color = Nothing)
        If ID = 1 Then
            Me.StatusLabel.Text = InputText
            Me.StatusLabel.BackColor = SelectedColor
        ElseIf ID = 2 Then
            Me.StatusSQLLabel.Text = InputText
            Me.StatusSQLLabel.BackColor = SelectedColor
        End If
        ' DoEvents lets the label repaint during long work on the UI thread, such as the
        ' validation loop, but it also processes pending input, so other handlers can run before
        ' the caller continues.
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Returns Nothing when the connection does not open, when the procedure returns no rows, or
    ''' after any exception has been shown in a message box. Callers must therefore test for
    ''' Nothing, not for an empty table.
    ''' </summary>
    Public Function GetAnyAvaliableNewVehicleFromAllRevs(Optional DateRegisteredFromMinistry As Date? = Nothing) As DataTable

        Dim resultTable As DataTable = Nothing
        Dim SQLConnectionObject As SQL.SQLConnectionClass = Nothing

        Try
            SQLConnectionObject = New SQL.SQLConnectionClass()

            If SQLConnectionObject.OpenConnection(My.Settings.VehicleStatsConnectionString) Then

                ' Create the SqlCommand
                Using sqlCommand As New System.Data.SqlClient.SqlCommand("GetAnyAvaliableNewVehicleFromAllRevsSP", SQLConnectionObject.SqlConnection)
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    ' CommandTimeout is in seconds, so the procedure may run for about sixteen
                    ' minutes before timing out.
                    sqlCommand.CommandTimeout = 999

                    Dim idParam = sqlCommand.Parameters.Add("@DateImportedFromMinistry", SqlDbType.DateTime)
                    ' The If operator needs a common type, so the date is cast to Object to share
                    ' it with DBNull; a missing date is sent as SQL NULL.
                    idParam.Value = If(DateRegisteredFromMinistry.HasValue, CType(DateRegisteredFromMinistry.Value, Object), DBNull.Value)

                    ' Execute the command and load the result into a DataTable
                    Using reader = sqlCommand.ExecuteReader()
                        ' With no rows the table is never created and the method returns Nothing.
                        If reader.HasRows Then
                            resultTable = New DataTable
                            resultTable.Load(reader)
                        End If
                    End Using
                End Using

                ' Closes the connection on the success path; the Catch block closes it on failure.
                SQLConnectionObject.CloseConnection()

            End If

        Catch sqlEx As Exception
            If SQLConnectionObject IsNot Nothing Then SQLConnectionObject.CloseConnection()
            MsgBox("Αδυναμία εκτέλεσης GetAnyAvaliableNewVehicleFromAllRevsSP λόγω :  " & vbNewLine & "Error: " & sqlEx.Message, MsgBoxStyle.Critical, "Error")
            Return Nothing
        End Try

        Return resultTable

    End Function
    ''' <summary>
    ''' Triggers the rule validation engine through the toolbar.
    ''' 
    ''' Used when the user clicks the [ExecuteRules] button.
    ''' This method invokes <see cref="RunValidations(Boolean, DataGridViewRow)"/>
    ''' with no per-row filtering to revalidate the entire dataset.
    ''' 
    ''' Effects:
    ''' • Applies all loaded rule sets to the full DataGridView.
    ''' • Sets <see cref="VehicleStats.MainForm.DoesTheRuleCodeIsBeenExecuted"/> = True on success.
    ''' 
    ''' Internally calls:
    ''' - <see cref="VehicleStats.MainForm.RunValidations(Boolean, DataGridViewRow)"/> with ApplyOnlyWhenIAmCommingBackFromRules = False
    ''' </summary>
    Public Sub ExecuteRules_Click(sender As Object, e As EventArgs) Handles ExecuteRules.Click
        ' No target row is given, so the whole grid is validated, and passing False sends that
        ' flag value on to ValidateRow.
        RunValidations(False)
    End Sub

    ''' <summary>
    ''' Loads the rule sets and validates either every grid row or only the given row.
    ''' </summary>
    Public Sub RunValidations(ApplyOnlyWhenIAmCommingBackFromRules As Boolean, Optional targetRow As DataGridViewRow = Nothing)
        Dim validationMessage As String = String.Empty
        Dim fuelChargingInfos As Dictionary(Of Integer, FuelChargingInfoClass)
        ' These lookups and the fuel charging data are loaded again on every call, even when only
        ' one row is validated.
        Dim countryFactoryMake As Dictionary(Of String, List(Of String)) = WorkingModule.GetCountryFactoryMake()
        Dim countryFactoryModels As Dictionary(Of String, List(Of String)) = WorkingModule.GetCountryFactoryModels()
        Dim countryFactoryRange As Dictionary(Of String, List(Of String)) = WorkingModule.GetCountryFactoryRange()
        fuelChargingInfos = FuelChargingRepositoryObject.LoadAll()

        ' If the rules fail to load, the whole toolbar is disabled and no row is validated.
        ' DoesTheRuleCodeIsBeenExecuted and the two dependent buttons keep their previous state.
        If Not ModelAlteringRulesBasedOnFuelObject.LoadRules(My.Settings.VehicleStatsConnectionString) Then
            UpdateStatusLabel(1, "⚠" & ModelAlteringRulesBasedOnFuelObject.ErrorMessage, Color.IndianRed)
            MainToolStrip.Enabled = False
        Else
            MainToolStrip.Enabled = True

            Dim validateWholeGrid As Boolean = targetRow Is Nothing
            ' The size modes are saved here and written back in Finally, so any change made during
            ' validation does not persist.
            Dim previousColumnsMode As DataGridViewAutoSizeColumnsMode = NewDataAVGView.AutoSizeColumnsMode
            Dim previousRowsMode As DataGridViewAutoSizeRowsMode = NewDataAVGView.AutoSizeRowsMode

            If validateWholeGrid Then
                ToolStripProgressBar.Visible = True
                ToolStripProgressBar.Minimum = 0
                ' Rows.Count includes the new-row placeholder, which the loop skips, so with an
                ' editable grid the bar stops one step short of Maximum.
                ToolStripProgressBar.Maximum = NewDataAVGView.Rows.Count
                ToolStripProgressBar.Value = 0
                ToolStripProgressBar.Step = 1
                ' Detaching DataBindingComplete keeps its handler from running during the pass;
                ' Finally attaches it again even if validation throws.
                RemoveHandler NewDataAVGView.DataBindingComplete, AddressOf NewDataAVGView_DataBindingComplete
                EnableDoubleBuffering(NewDataAVGView)
                NewDataAVGView.SuspendLayout()
                SuspendPainting(NewDataAVGView)
            End If

            Try
                UpdateStatusLabel(1, "Εφαρμογή κανόνων ... παρακαλώ περιμένετε", Color.Azure)
                Application.DoEvents()

                If validateWholeGrid Then
                    For Each row As DataGridViewRow In NewDataAVGView.Rows
                        ' The placeholder new row is skipped because it holds no data to validate.
                        If row IsNot Nothing AndAlso Not row.IsNewRow Then
                            ToolStripProgressBar.PerformStep()
                            ValidateRow(row, countryFactoryMake, countryFactoryModels, countryFactoryRange, fuelChargingInfos, ApplyOnlyWhenIAmCommingBackFromRules, validationMessage)
                        End If
                    Next
                Else
                    If targetRow IsNot Nothing AndAlso Not targetRow.IsNewRow Then ValidateRow(targetRow, countryFactoryMake, countryFactoryModels, countryFactoryRange, fuelChargingInfos, ApplyOnlyWhenIAmCommingBackFromRules, validationMessage)
                End If

                UpdateStatusLabel(1, "", Control.DefaultBackColor)
                ' On success the flag is set and reported here, and reported a second time after
                ' Finally together with the success message.
                DoesTheRuleCodeIsBeenExecuted = True
                DoesTheRuleCodeIsBeenExecutedEventSub(DoesTheRuleCodeIsBeenExecuted)
            Catch ex As Exception
                UpdateStatusLabel(1, "", Control.DefaultBackColor)
                ' Any exception from ValidateRow ends the whole pass, so rows after the failing
                ' one are not validated.
                DoesTheRuleCodeIsBeenExecuted = False
                DoesTheRuleCodeIsBeenExecutedEventSub(DoesTheRuleCodeIsBeenExecuted)
                UpdateStatusLabel(2, "✅ Διαδικασία εύρεσης συσχετίσεων απέτυχε λόγω προβλήματος : " & ex.Message, Color.IndianRed)
                Beep()
            Finally
                If validateWholeGrid Then
                    NewDataAVGView.AutoSizeColumnsMode = previousColumnsMode
                    NewDataAVGView.AutoSizeRowsMode = previousRowsMode
                    ResumePainting(NewDataAVGView)
                    NewDataAVGView.ResumeLayout()
                    AddHandler NewDataAVGView.DataBindingComplete, AddressOf NewDataAVGView_DataBindingComplete
                    ' Setting Maximum equal to Minimum also pulls Value down to it, which empties
                    ' the bar; Visible is left True.
                    ToolStripProgressBar.Maximum = ToolStripProgressBar.Minimum
                End If
            End Try

            If DoesTheRuleCodeIsBeenExecuted Then
                UpdateStatusLabel(2, "✅ Διαδικασία εύρεσης συσχετίσεων ολοκληρώθηκε με επιτυχία.", Color.LightGreen)
                DoesTheRuleCodeIsBeenExecutedEventSub(DoesTheRuleCodeIsBeenExecuted)
            End If

            ' Both buttons follow the flag, so a failed pass disables them until a later run
            ' succeeds.
            ToolStripUpdateAllRev.Enabled = DoesTheRuleCodeIsBeenExecuted
            ToolStripRefresh.Enabled = DoesTheRuleCodeIsBeenExecuted
        End If
    End Sub
End Class
