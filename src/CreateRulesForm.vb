' Builds a vehicle-description rule from one correlation grid row and stores it through a stored
' procedure. Load reads three lookup tables into the criteria and addition combo boxes, copies the
' row's original and final values into labels, and fills DGVrules with the existing rules. The
' user picks criterion A, optionally criterion B, a match mode for each, and for make, model and
' range an optional joining character plus extra text. ValidateCombos runs on almost every input
' event: it rebuilds the final labels and enables ImportRules only when every required field is
' set. ImportRules_Click packs the inputs into a SetNewRuleClass, InsertNewRules returns the new
' ID, and the grid is reloaded with that rule highlighted, while RuleDisposeButton deactivates the
' selected rule and the public fields record the last inserted or deactivated ID.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.ConstrainedExecution

Public Class CreateRulesForm
    Private OriginalComboBoxMakeItems As New List(Of String)
    Private OriginalComboBoxModelItems As New List(Of String)
    Private SuppressMakeFilter As Boolean = False
    Private SuppressModelFilter As Boolean = False
    Private UserSelecting As Boolean = False
    Private UpdatingMake As Boolean = False
    Private UpdatingModel As Boolean = False
    Private UserSelectingModel As Boolean = False
    ''' <summary>
    ''' Correlation row passed to the constructor. GetCell reads every column value from it, so each
    ''' method that calls GetCell relies on it being set; when it is Nothing, Load skips the whole
    ''' rule-building setup.
    ''' </summary>
    Private ReadOnly _RowFromCorrelation As DataGridViewRow
    ''' <summary>
    ''' Holds the constructor's ID until the grid's first DataBindingComplete, which resets it to
    ''' Nothing.
    ''' </summary>
    Private _PendingHighlightId As Integer? = Nothing
    ''' <summary>
    ''' Read once in Load to enable RuleDisposeButton and to choose its tooltip.
    ''' </summary>
    Private _CanDeleteRule As Boolean = True
    ''' <summary>
    ''' Keyed by criteria ID. When it has entries, Load limits cmbCriteriaA to those IDs, and both
    ''' criterion handlers read the text for the chosen ID from it, so every ID a user can select
    ''' must be a key here. ExitToolTipButton clears it before closing.
    ''' </summary>
    Public CriteriaNamingsResultsDictionary As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' When non-empty, and the row's fuel code is a key of IsRelatedToKWatFuelCode, Load removes
    ''' "KWatt word" from the final model text. For example, KWatt "80" with word "X" turns "Alpha
    ''' 80 X" into "Alpha ".
    ''' </summary>
    Public KWatt As String
    Public KWattWordDefineWhenAlteringElectric As String
    ''' <summary>
    ''' Rebuilt on every committed criterion A choice. It holds every entry of
    ''' CriteriaNamingsResultsDictionary except the chosen ID, so criterion B cannot offer the
    ''' criterion already used by A.
    ''' </summary>
    Private DictionaryToRemoveIDFromSecondMatch As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Stays -1 until InsertNewRules returns an ID; ImportRules_Click also sets it back to -1 after
    ''' a failed insert.
    ''' </summary>
    Public NewIDCreated As Integer = -1
    ''' <summary>
    ''' Set to the rule ID only after DeactivateCarRuleSP runs without an exception.
    ''' </summary>
    Public DeleteID As Integer = -1
    ''' <summary>
    ''' Becomes True only when a deactivation succeeds on a form that was opened without a
    ''' correlation row.
    ''' </summary>
    Public IsruleDeletedFromTheOutsideOfTheGrid As Boolean = False
    ''' <summary>
    ''' Trimmed display text of the last committed cmbCriteriaMatchA choice; Load resets it to
    ''' empty.
    ''' </summary>
    Private SelectedMatchAText As String = String.Empty
    ''' <summary>
    ''' Master lookup table that is never bound to a control. The three addition combos each get a
    ''' Copy, while UpdateFinalMake, UpdateFinalModel and UpdateFinalrange run their Select filters
    ''' on this table to find the OutputCharacter for a chosen code.
    ''' </summary>
    Private CarRulesAdditionsCharactersCodesDT As New DataTable

    ''' <summary>
    ''' Only stores its arguments; all database reads and control binding wait for Load.
    ''' </summary>
    Public Sub New(row As DataGridViewRow, ID As Integer, CanDeleteRule As Boolean)
        InitializeComponent()
        _RowFromCorrelation = row
        _PendingHighlightId = ID
        _CanDeleteRule = CanDeleteRule
    End Sub
    ''' <summary>
    ''' If a correlation row is present and any lookup table fails to load, the Return leaves the
    ''' form without the rules grid and without the KWatt check below. The getter has already
    ''' written the reason to StatusLabel.
    ''' </summary>
    Private Sub CreateRulesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim version As Version = assembly.GetName().Version
        Me.Text = "Φόρμα Κανόνων - " & "Version" & " : " & version.Major.ToString & "." & version.Minor.ToString & "." & version.Build.ToString & "." & version.Revision.ToString

        ' Integer division puts the splitter in the middle, e.g. a height of 601 gives 300.
        SplitContainer1.SplitterDistance = SplitContainer1.Height \ 2

        ' ImportRules starts disabled, and only ValidateCombos turns it on.
        ImportRules.Enabled = False

        ' Each addition combo and text box stays disabled until its check box is ticked. The
        ' CheckBoxFor*_CheckedChanged handlers and the addition combo handlers enable them later.
        CMBCarRulesAdditionsCharactersCodesMake.Enabled = False
        AdditionTextForMake.Text = String.Empty
        AdditionTextForMake.Enabled = False
        CheckBoxForMake.Checked = False

        CMBCarRulesAdditionsCharactersCodesModel.Enabled = False
        AdditionTextForModel.Text = String.Empty
        AdditionTextForModel.Enabled = False
        CheckBoxForModel.Checked = False

        CMBCarRulesAdditionsCharactersCodesRange.Enabled = False
        AdditionTextForRange.Text = String.Empty
        AdditionTextForRange.Enabled = False
        CheckBoxForRange.Checked = False
        SelectedMatchAText = String.Empty
        ' A rule can be deactivated only when the caller passed CanDeleteRule = True.
        RuleDisposeButton.Enabled = _CanDeleteRule
        MyToolTip.SetToolTip(PictureBox1, "ΠΡΟΣΟΧΗ Θα αφαιρεθούν τα KWat από την περιγραφή! ")

        If _CanDeleteRule = False Then
            RuleDisposeButton.ToolTipText = "Δεν επιτρέπεται αναίρεση του κανόνα διότι έχει γίνει ήδη ενημέρωση στον πίνακα AllRev."
        Else
            RuleDisposeButton.ToolTipText = "Αναίρεση επιλεγμένου κανόνα."
        End If

        ' This whole block needs the correlation row. Without it, the form only lists the existing
        ' rules.
        If _RowFromCorrelation IsNot Nothing Then
            Dim CriteriaDT As DataTable
            CriteriaDT = GetCriteriaNamings(CriteriaNamingsResultsDictionary)

            ' GetCriteriaNamings returns Nothing on any failure, so Nothing here means the error
            ' is already shown in StatusLabel.
            If CriteriaDT Is Nothing Then Return

            Dim CarRulesCriteriaCodesDT As DataTable
            CarRulesCriteriaCodesDT = GetCarRulesCriteriaCodes()
            If CarRulesCriteriaCodesDT Is Nothing Then Return

            CarRulesAdditionsCharactersCodesDT = GetCarRulesAdditionsCharactersCodes()
            If CarRulesAdditionsCharactersCodesDT Is Nothing Then Return

            ' Init labels show the row's original values, and the Final labels set further down
            ' show the corrected ones. GetCell turns Nothing or DBNull into an empty string, so a
            ' missing value shows as a blank label.
            InitLabelType.Text = GetCell("OriginalΚωδικόςΟχήματος")
            InitLabelMake.Text = GetCell("OriginalMake")
            InitLabelModel.Text = GetCell("OriginalModel")

            ' DropDownList blocks typed text, so a SelectedIndex of -1 always means nothing was
            ' chosen, which ValidateCombos checks. Setting -1 after binding clears the first row
            ' that binding selects by default.
            cmbCriteriaA.DropDownStyle = ComboBoxStyle.DropDownList
            cmbCriteriaA.DataSource = CriteriaDT
            cmbCriteriaA.DisplayMember = "CriteriaSelection"
            cmbCriteriaA.ValueMember = "ID"
            cmbCriteriaA.AutoSize = True
            cmbCriteriaA.SelectedIndex = -1

            cmbCriteriaMatchA.DropDownStyle = ComboBoxStyle.DropDownList
            cmbCriteriaMatchA.DataSource = CarRulesCriteriaCodesDT.Copy() ' On DataBinding the original table acts as a reference point to further manipulation 
            cmbCriteriaMatchA.DisplayMember = "SearchingDefinition"
            cmbCriteriaMatchA.ValueMember = "CarCodeCriteria"
            cmbCriteriaMatchA.SelectedIndex = -1

            cmbCriteriaMatchB.DropDownStyle = ComboBoxStyle.DropDownList
            ' Separate copies also keep the selections independent. Combos bound to the same table
            ' on one form share a CurrencyManager and would move together.
            cmbCriteriaMatchB.DataSource = CarRulesCriteriaCodesDT.Copy() ' On DataBinding the original table acts as a reference point to further manipulation 
            cmbCriteriaMatchB.DisplayMember = "SearchingDefinition"
            cmbCriteriaMatchB.ValueMember = "CarCodeCriteria"
            cmbCriteriaMatchB.SelectedIndex = -1

            CMBCarRulesAdditionsCharactersCodesMake.DropDownStyle = ComboBoxStyle.DropDownList
            CMBCarRulesAdditionsCharactersCodesMake.DataSource = CarRulesAdditionsCharactersCodesDT.Copy() ' On DataBinding the original table acts as a reference point to further manipulation 
            CMBCarRulesAdditionsCharactersCodesMake.DisplayMember = "Notes"
            CMBCarRulesAdditionsCharactersCodesMake.ValueMember = "CharacterAdditionCode"
            CMBCarRulesAdditionsCharactersCodesMake.SelectedIndex = -1

            CMBCarRulesAdditionsCharactersCodesModel.DropDownStyle = ComboBoxStyle.DropDownList
            CMBCarRulesAdditionsCharactersCodesModel.DataSource = CarRulesAdditionsCharactersCodesDT.Copy() ' On DataBinding the original table acts as a reference point to further manipulation 
            CMBCarRulesAdditionsCharactersCodesModel.DisplayMember = "Notes"
            CMBCarRulesAdditionsCharactersCodesModel.ValueMember = "CharacterAdditionCode"
            CMBCarRulesAdditionsCharactersCodesModel.SelectedIndex = -1

            CMBCarRulesAdditionsCharactersCodesRange.DropDownStyle = ComboBoxStyle.DropDownList
            CMBCarRulesAdditionsCharactersCodesRange.DataSource = CarRulesAdditionsCharactersCodesDT.Copy() ' On DataBinding the original table acts as a reference point to further manipulation 
            CMBCarRulesAdditionsCharactersCodesRange.DisplayMember = "Notes"
            CMBCarRulesAdditionsCharactersCodesRange.ValueMember = "CharacterAdditionCode"
            CMBCarRulesAdditionsCharactersCodesRange.SelectedIndex = -1

            ' These are the values the rule will set. SetMake, SetModel and SetRange in
            ' ImportRules_Click are read from the same cells.
            FinalLabelType.Text = GetCell("Κωδικός Οχήματος")
            FinalLabelMake.Text = GetCell("Make")
            FinalLabelModel.Text = GetCell("Model")
            FinalLabelRange.Text = GetCell("Range")

            ' Any failure here is swallowed. A RuleID that is empty cannot convert to the Integer
            ' parameter of HighLightIt and ends up in the empty Catch after the grid is already
            ' loaded. If LoadRulesData itself threw, the grid still has no DataSource and the
            ' block below loads it.
            Try
                LoadRulesData()
                FormatGrid()
                HighLightIt(GetCell("RuleID"))
            Catch ex As Exception
            End Try

        End If
        ' Reached when no correlation row was given or when the load above failed before binding.
        ' In both cases the grid is shown without a highlight, and the two input group boxes are
        ' disabled, so only browsing and deactivation remain.
        If DGVrules.DataSource Is Nothing AndAlso DGVrules.Rows.Count = 0 Then
            LoadRulesData()
            FormatGrid()
            HighLightIt(-1)
            GroupBox8.Enabled = False
            GroupBox2.Enabled = False
        End If
        ' GetCell is evaluated only when KWatt is non-empty, because AndAlso short-circuits.
        If Not String.IsNullOrEmpty(KWatt) AndAlso IsRelatedToKWatFuelCode.ContainsKey(GetCell("Κωδικός Καυσίμου")) Then
            PictureBox1.Visible = True

            FinalLabelModel.BackColor = Color.LightCoral
            MessageBox.Show("ΠΡΟΣΟΧΗ ! ! !" + vbCrLf + vbCrLf + "Tο συγκεκριμένο όχημα περιλαμβάνει στην τελική περιγραφή την προσθήκη χαρακτηριστικών που έχουν να κάνουν με τα KWatt." + vbCrLf + vbCrLf + FinalLabelModel.Text + vbCrLf + vbCrLf + "Επειδή αυτό το χαρακτηριστικό (" + KWatt.ToString + " " + KWattWordDefineWhenAlteringElectric + ") μπορεί να μεταβληθεί στο μέλλον, δεν μπορεί να οριστεί ολόκληρο το λεκτικό ως κανόνα με αυτά τα χαρακτηριστικά." + vbCrLf + vbCrLf + "Για αυτό τόν λόγο το, από το λεκτικό θα αφαιρεθούν αυτά τα χαρακτηριστικά και σε επόμενη χρήση του συγκεκριμένου κανόνα όταν αυτός θα έχει εκτελεστεί, θα προστίθενται τα KWat που θα ορίζει το υπουργείο.", "Προσοχή", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' The label keeps any surrounding spaces, but the row cell gets the trimmed text.
            ' Writing it back into the correlation row means every later GetCell("Model") returns
            ' the stripped value. UpdateFinalModel, CheckBoxForModel and ImportRules_Click all
            ' depend on that. Example: "Alpha 80 X" with KWatt "80" and word "X" stores "Alpha".
            FinalLabelModel.Text = FinalLabelModel.Text.Replace(KWatt.ToString & " " & KWattWordDefineWhenAlteringElectric, "")
            _RowFromCorrelation.Cells("Model").Value = FinalLabelModel.Text.Replace(KWatt.ToString & " " & KWattWordDefineWhenAlteringElectric, "").ToString.Trim
        Else
            PictureBox1.Visible = False
            FinalLabelModel.BackColor = Control.DefaultBackColor
        End If
    End Sub

    ''' <summary>
    ''' Reloads every rule through SeekingCarRuleSP with both filters sent as NULL. It runs at Load,
    ''' after a successful insert and after a deactivation. Rebinding rebuilds the grid rows, so row
    ''' styles from an earlier HighLightIt are gone afterwards.
    ''' </summary>
    Private Sub LoadRulesData()
        Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
            Using cmd As New SqlCommand("SeekingCarRuleSP", conn)
                cmd.CommandType = CommandType.StoredProcedure

                cmd.Parameters.AddWithValue("@ProvidingModel", DBNull.Value)
                cmd.Parameters.AddWithValue("@ProvidingMake", DBNull.Value)

                Dim DA As New SqlDataAdapter(cmd)

                Dim DT As New DataTable
                ' The adapter opens and closes the connection by itself, because the connection is
                ' still closed when Fill runs.
                DA.Fill(DT)
                ' Sorting the DefaultView by ID descending puts the newest rule first. The sort
                ' needs an ID column, which HighLightIt and RuleDisposeButton_Click also read.
                DT.DefaultView.Sort = "ID DESC"
                DGVrules.DataSource = DT.DefaultView

                ' Header visual styles must be off, or the header cell style set in FormatGrid is
                ' ignored.
                DGVrules.EnableHeadersVisualStyles = False

                DGVrules.DefaultCellStyle.BackColor = Color.White
                DGVrules.AlternatingRowsDefaultCellStyle.BackColor = Color.LightGray
                DGVrules.DefaultCellStyle.Font = DGVrules.Font
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Called after every LoadRulesData. It sizes columns and rows to the content of all cells,
    ''' including the ones not on screen.
    ''' </summary>
    Private Sub FormatGrid()
        DGVrules.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        DGVrules.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        DGVrules.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only for a user's choice, not when code sets SelectedIndex.
    ''' The handler rebuilds cmbCriteriaB without the criterion chosen for A. Example: with keys 1,
    ''' 2 and 3, choosing 2 leaves B with 1 and 3. If A's ID is the only key, the new dictionary is
    ''' empty, so GetCriteriaNamings returns every available criterion, A's included.
    ''' </summary>
    Private Sub ComboBoxCriteriaA_Changed(sender As Object, e As EventArgs) Handles cmbCriteriaA.SelectionChangeCommitted ' works with Items Click as event
        Dim combo = DirectCast(sender, ComboBox)
        If Not combo.SelectedValue Is Nothing Then
            Dim SelectedNumericID As Integer = CType(combo.SelectedValue, Integer)

            ' The lookup runs before rebinding. An ID that is not a key throws here, before B is
            ' touched.
            Dim FilterItem As String = CriteriaNamingsResultsDictionary(SelectedNumericID)
            DictionaryToRemoveIDFromSecondMatch = New Dictionary(Of Integer, String)
            For Each Keyvalue As Integer In CriteriaNamingsResultsDictionary.Keys
                If Keyvalue <> SelectedNumericID Then
                    DictionaryToRemoveIDFromSecondMatch.Add(Keyvalue, CriteriaNamingsResultsDictionary(Keyvalue))
                End If
            Next

            Dim CriteriaDT As DataTable
            CriteriaDT = GetCriteriaNamings(DictionaryToRemoveIDFromSecondMatch)

            If CriteriaDT Is Nothing Then Return

            cmbCriteriaB.DropDownStyle = ComboBoxStyle.DropDownList
            ' Rebinding replaces B's list and the -1 below clears its choice. The B text box is
            ' emptied too, so any earlier B choice must be made again.
            cmbCriteriaB.DataSource = CriteriaDT
            cmbCriteriaB.DisplayMember = "CriteriaSelection"
            cmbCriteriaB.ValueMember = "ID"
            cmbCriteriaB.AutoSize = True
            cmbCriteriaB.SelectedIndex = -1
            CriteriaBTextBoxResults.Text = ""
            CriteriaATextBoxResults.Text = FilterItem
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen criterion's text into the B box and enables cmbCriteriaMatchB. That combo
    ''' is not disabled anywhere in this code.
    ''' </summary>
    Private Sub ComboBoxCriteriaB_Changed(sender As Object, e As EventArgs) Handles cmbCriteriaB.SelectionChangeCommitted ' works with Items Click as event
        Dim combo = DirectCast(sender, ComboBox)
        If Not combo.SelectedValue Is Nothing Then
            Dim SelectedNumericID As Integer = CType(combo.SelectedValue, Integer)
            Dim FilterItem As String = CriteriaNamingsResultsDictionary(SelectedNumericID)
            CriteriaBTextBoxResults.Text = FilterItem
            cmbCriteriaMatchB.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the trimmed visible text of the match choice. The bound value is read straight
    ''' from the combo in ImportRules_Click.
    ''' </summary>
    Private Sub cmbCriteriaMatchA_Changed(sender As Object, e As EventArgs) Handles cmbCriteriaMatchA.SelectionChangeCommitted ' works with Items Click as event
        Dim combo = DirectCast(sender, ComboBox)
        If combo.SelectedValue IsNot Nothing Then
            If combo IsNot Nothing AndAlso combo.SelectedItem IsNot Nothing Then
                Dim FilterItem As String = combo.Text.Trim
                SelectedMatchAText = FilterItem
            End If
        End If
    End Sub

    ''' <summary>
    ''' An InputDict that is Nothing or empty returns every available criterion. Otherwise only the
    ''' dictionary's keys are returned, ordered by ID. Failures are reported in StatusLabel and
    ''' return Nothing, which every caller treats as a reason to stop.
    ''' </summary>
    Public Function GetCriteriaNamings(Optional InputDict As Dictionary(Of Integer, String) = Nothing) As DataTable
        Dim CriteriaTable As New DataTable
        Try
            Dim CriteriaSQLQuery As String
            If InputDict Is Nothing OrElse InputDict.Count = 0 Then
                CriteriaSQLQuery = "
                SELECT [ID], [CriteriaSelection]
                FROM [CarRulesCriteriaNamings]
                WHERE [Available] = 1
                ORDER BY [ID];"
            Else
                ' Keys are Integers, so the joined list holds only digits, minus signs and commas,
                ' e.g. keys 1 and 3 give "IN (1,3)".
                Dim selectedIDs As String = String.Join(",", InputDict.Keys)

                CriteriaSQLQuery = $"
                SELECT [ID], [CriteriaSelection]
                FROM [CarRulesCriteriaNamings]
                WHERE [Available] = 1
                AND [ID] IN ({selectedIDs})
                ORDER BY [ID];"
            End If

            Using CriteriaConnection As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using CriteriaCommand As New SqlCommand(CriteriaSQLQuery, CriteriaConnection)
                    Using CriteriaDA As New SqlDataAdapter(CriteriaCommand)
                        ' Opening the connection first means Fill leaves it open, and the Using
                        ' blocks close it.
                        CriteriaConnection.Open()
                        CriteriaDA.Fill(CriteriaTable)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Αποτυχία ανάγνωσης στοιχείων από τον CarRulesCriteriaNamings πίνακα: " & ex.Message, Color.IndianRed)
            Return Nothing
        End Try

        Return CriteriaTable
    End Function

    ''' <summary>
    ''' Loads the whole additions table ordered by code. OutputCharacter and Notes come from the
    ''' same rows, so the text shown in the combos and the character joined in the UpdateFinal*
    ''' methods always match.
    ''' </summary>
    Public Function GetCarRulesAdditionsCharactersCodes() As DataTable
        Dim CriteriaTable As New DataTable
        Try
            Dim CarRulesAdditionsCharactersCodesQuery As String = "SELECT * FROM [CarRulesAdditionsCharactersCodes] ORDER BY [CharacterAdditionCode];"

            Using CriteriaConnection1 As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using CriteriaCommand1 As New SqlCommand(CarRulesAdditionsCharactersCodesQuery, CriteriaConnection1)
                    Using CriteriaDA1 As New SqlDataAdapter(CriteriaCommand1)
                        CriteriaConnection1.Open()

                        CriteriaDA1.Fill(CriteriaTable)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Αποτυχία ανάγνωσης στοιχείων από τον CarRulesAdditionsCharactersCodes πίνακα: " & ex.Message, Color.IndianRed)
            Return Nothing
        End Try

        Return CriteriaTable
    End Function
    ''' <summary>
    ''' Supplies the match modes for both match combos. Like the other getters, it returns Nothing
    ''' after reporting a failure in StatusLabel.
    ''' </summary>
    Public Function GetCarRulesCriteriaCodes() As DataTable
        Dim t As New DataTable
        Try
            Dim CriteriaSQLQuery As String = "SELECT [CarCodeCriteria],[SearchingDefinition] FROM [CarRulesCriteriaCodes]"

            Using CriteriaConnection2 As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                Using CriteriaCommand2 As New SqlCommand(CriteriaSQLQuery, CriteriaConnection2)
                    Using CriteriaDA As New SqlDataAdapter(CriteriaCommand2)
                        CriteriaConnection2.Open()

                        CriteriaDA.Fill(t)

                    End Using
                End Using
            End Using
        Catch ex As Exception
            UpdateStatusLabel(1, "⚠ Αποτυχία ανάγνωσης στοιχείων από τον Get Criteria Namings πίνακα: " & ex.Message, Color.IndianRed)
            Return Nothing
        End Try

        Return t
    End Function

    ''' <summary>
    ''' Reads a value from the correlation row by column name. Nothing and DBNull both become an
    ''' empty string, so callers never have to check for null.
    ''' </summary>
    Private Function GetCell(colName As String) As String
        Dim v = _RowFromCorrelation.Cells(colName).Value
        Return If(v Is Nothing OrElse v Is DBNull.Value, String.Empty, v.ToString())
    End Function

    ''' <summary>
    ''' Clears the shared criteria dictionary before closing.
    ''' </summary>
    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        CriteriaNamingsResultsDictionary.Clear()
        Close()
    End Sub

    ''' <summary>
    ''' ID 1 writes to StatusLabel and ID 2 to StatusSQLLabel. Any other ID changes nothing. An
    ''' omitted color is Color.Empty. DoEvents lets the label repaint before a long operation goes
    ''' on, and it also processes any pending input.
    ''' </summary>
    Public Sub UpdateStatusLabel(ByVal ID As SByte, InputText As String, Optional ByVal SelectedColor As System.Drawing.Color = Nothing)
        If ID = 1 Then
            StatusLabel.Text = InputText
            StatusLabel.BackColor = SelectedColor
        ElseIf ID = 2 Then
            StatusSQLLabel.Text = InputText
            StatusSQLLabel.BackColor = SelectedColor
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A ticked box means criterion B is not used. ValidateCombos also handles this event and skips
    ''' every B check in that case, and ImportRules_Click sends B as empty.
    ''' </summary>
    Private Sub CheckBoxUseOfB_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxUseOfB.CheckedChanged
        Dim CheckBoxUseOfB_ = DirectCast(sender, CheckBox)
        cmbCriteriaB.Enabled = Not CheckBoxUseOfB_.Checked
        CriteriaBTextBoxResults.Enabled = Not CheckBoxUseOfB_.Checked
    End Sub

    ''' <summary>
    ''' Unticking restores the row's make, clears the extra text and the chosen code, and removes
    ''' the yellow mark. Setting SelectedIndex in code does not raise SelectionChangeCommitted.
    ''' Ticking opens the code list, but only if it has items.
    ''' </summary>
    Private Sub CheckBoxForMake_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxForMake.CheckedChanged
        Dim PassSender = DirectCast(sender, CheckBox)
        CMBCarRulesAdditionsCharactersCodesMake.Enabled = PassSender.Checked

        If PassSender.Checked = False Then
            FinalLabelMake.Text = GetCell("Make")
            AdditionTextForMake.Text = ""
            AdditionTextForMake.Enabled = PassSender.Checked
            FinalLabelMake.BackColor = Control.DefaultBackColor
            CMBCarRulesAdditionsCharactersCodesMake.SelectedIndex = -1
        Else
            If CMBCarRulesAdditionsCharactersCodesMake IsNot Nothing AndAlso
               CMBCarRulesAdditionsCharactersCodesMake.Items.Count > 0 Then
                CMBCarRulesAdditionsCharactersCodesMake.Focus()
                CMBCarRulesAdditionsCharactersCodesMake.DroppedDown = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' The extra text box is enabled only after a code is chosen. If the box is still empty, focus
    ''' moves there instead of building a final make with nothing to add.
    ''' </summary>
    Private Sub CMBCarRulesAdditionsCharactersCodes_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles CMBCarRulesAdditionsCharactersCodesMake.SelectionChangeCommitted
        AdditionTextForMake.Enabled = True
        If Not String.IsNullOrEmpty(AdditionTextForMake.Text.Trim()) Then
            UpdateFinalMake()
        Else
            AdditionTextForMake.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The final make is the row's make, plus the OutputCharacter stored for the chosen code, plus
    ''' the trimmed extra text. Example: make "Alpha", character "-" and text " Sport " give
    ''' "Alpha-Sport". It does nothing unless the box is ticked and a code is chosen, and any error
    ''' is swallowed so the label keeps its last text.
    ''' </summary>
    Public Sub UpdateFinalMake()
        Try
            If CheckBoxForMake.Checked AndAlso CMBCarRulesAdditionsCharactersCodesMake.SelectedIndex > -1 Then
                ' The code goes into the filter without quotes, so it is compared as a number
                ' against CharacterAdditionCode.
                Dim OutputCharacter = CarRulesAdditionsCharactersCodesDT.Select("CharacterAdditionCode = " & CMBCarRulesAdditionsCharactersCodesMake.SelectedValue.ToString & "").FirstOrDefault()?.Item("OutputCharacter")

                FinalLabelMake.Text = GetCell("Make") + OutputCharacter + AdditionTextForMake.Text.ToString.Trim()
                FinalLabelMake.BackColor = Color.Yellow
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same steps as UpdateFinalMake for the model. GetCell("Model") may already have lost the
    ''' KWatt text, because Load wrote the stripped value back into the row.
    ''' </summary>
    Public Sub UpdateFinalModel()
        Try
            If CheckBoxForModel.Checked AndAlso CMBCarRulesAdditionsCharactersCodesModel.SelectedIndex > -1 Then
                Dim OutputCharacter = CarRulesAdditionsCharactersCodesDT.Select("CharacterAdditionCode = " & CMBCarRulesAdditionsCharactersCodesModel.SelectedValue.ToString & "").FirstOrDefault()?.Item("OutputCharacter")

                FinalLabelModel.Text = GetCell("Model") + OutputCharacter + AdditionTextForModel.Text.ToString.Trim()
                FinalLabelModel.BackColor = Color.Yellow
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as UpdateFinalMake for the range. It reads the cell named "range".
    ''' </summary>
    Public Sub UpdateFinalrange()
        Try
            If CheckBoxForRange.Checked AndAlso CMBCarRulesAdditionsCharactersCodesRange.SelectedIndex > -1 Then
                Dim OutputCharacter = CarRulesAdditionsCharactersCodesDT.Select("CharacterAdditionCode = " & CMBCarRulesAdditionsCharactersCodesRange.SelectedValue.ToString & "").FirstOrDefault()?.Item("OutputCharacter")

                FinalLabelRange.Text = GetCell("range") + OutputCharacter + AdditionTextForRange.Text.ToString.Trim()
                FinalLabelRange.BackColor = Color.Yellow
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Enter updates the label at once, then runs the full validation so ImportRules can become
    ''' enabled without leaving the box.
    ''' </summary>
    Private Sub AdditionTextForMake_KeyDown(sender As Object, e As KeyEventArgs) Handles AdditionTextForMake.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True ' prevents Windows "ding"
            UpdateFinalMake()
            e.SuppressKeyPress = True ' prevents keypress from reaching control
            ValidateCombos()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as CheckBoxForMake_CheckedChanged. Unticking resets FinalLabelModel to the
    ''' row's model cell, which is the KWatt-stripped value when Load changed it.
    ''' </summary>
    Private Sub CheckBoxForModel_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxForModel.CheckedChanged
        Dim PassSender = DirectCast(sender, CheckBox)
        CMBCarRulesAdditionsCharactersCodesModel.Enabled = PassSender.Checked

        If PassSender.Checked = False Then
            FinalLabelModel.Text = GetCell("model")
            AdditionTextForModel.Text = ""
            AdditionTextForModel.Enabled = PassSender.Checked
            FinalLabelModel.BackColor = Control.DefaultBackColor
            CMBCarRulesAdditionsCharactersCodesModel.SelectedIndex = -1
        Else

            If CMBCarRulesAdditionsCharactersCodesModel IsNot Nothing AndAlso
               CMBCarRulesAdditionsCharactersCodesModel.Items.Count > 0 Then
                CMBCarRulesAdditionsCharactersCodesModel.Focus()
                CMBCarRulesAdditionsCharactersCodesModel.DroppedDown = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the make code handler: build the final model only when extra text already
    ''' exists, otherwise move focus to the text box.
    ''' </summary>
    Private Sub CMBCarRulesAdditionsCharactersCodesModel_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles CMBCarRulesAdditionsCharactersCodesModel.SelectionChangeCommitted
        AdditionTextForModel.Enabled = True
        If Not String.IsNullOrEmpty(AdditionTextForModel.Text.Trim()) Then
            UpdateFinalModel()
        Else
            AdditionTextForModel.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter in the model text box updates FinalLabelModel and revalidates, the same way as for
    ''' make.
    ''' </summary>
    Private Sub AdditionTextForModel_KeyDown(sender As Object, e As KeyEventArgs) Handles AdditionTextForModel.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True ' prevents Windows "ding"
            UpdateFinalModel()
            e.SuppressKeyPress = True ' prevents keypress from reaching control
            ValidateCombos()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as CheckBoxForMake_CheckedChanged for the range controls.
    ''' </summary>
    Private Sub CheckBoxForrange_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxForRange.CheckedChanged
        Dim PassSender = DirectCast(sender, CheckBox)
        CMBCarRulesAdditionsCharactersCodesRange.Enabled = PassSender.Checked

        If PassSender.Checked = False Then
            FinalLabelRange.Text = GetCell("range")
            AdditionTextForRange.Text = ""
            AdditionTextForRange.Enabled = PassSender.Checked
            FinalLabelRange.BackColor = Control.DefaultBackColor
            CMBCarRulesAdditionsCharactersCodesRange.SelectedIndex = -1
        Else
            If CMBCarRulesAdditionsCharactersCodesRange IsNot Nothing AndAlso
               CMBCarRulesAdditionsCharactersCodesRange.Items.Count > 0 Then
                CMBCarRulesAdditionsCharactersCodesRange.Focus()
                CMBCarRulesAdditionsCharactersCodesRange.DroppedDown = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the make code handler, for the range.
    ''' </summary>
    Private Sub CMBCarRulesAdditionsCharactersCodesrange_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles CMBCarRulesAdditionsCharactersCodesRange.SelectionChangeCommitted
        AdditionTextForRange.Enabled = True
        If Not String.IsNullOrEmpty(AdditionTextForRange.Text.Trim()) Then
            UpdateFinalrange()
        Else
            AdditionTextForRange.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter in the range text box updates FinalLabelRange and revalidates.
    ''' </summary>
    Private Sub AdditionTextForrange_KeyDown(sender As Object, e As KeyEventArgs) Handles AdditionTextForRange.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True ' prevents Windows "ding"
            UpdateFinalrange()
            e.SuppressKeyPress = True ' prevents keypress from reaching control
            ValidateCombos()
        End If
    End Sub

    ''' <summary>
    ''' Handles nearly every input event and also runs on Enter in the extra text boxes, so the
    ''' enabled state of ImportRules always reflects the current inputs. Required fields: criterion
    ''' A and match A; criterion B, match B and the B text unless B is skipped; and for each ticked
    ''' make, model or range box, a chosen code and non-empty extra text. It also clears the
    ''' TranslateRule log.
    ''' </summary>
    Private Sub ValidateCombos() Handles cmbCriteriaMatchA.SelectionChangeCommitted, cmbCriteriaA.SelectionChangeCommitted,
        CheckBoxUseOfB.CheckedChanged, cmbCriteriaMatchB.SelectionChangeCommitted, cmbCriteriaB.SelectionChangeCommitted,
        AdditionTextForMake.TextChanged, AdditionTextForMake.Leave, CMBCarRulesAdditionsCharactersCodesMake.SelectionChangeCommitted,
        CheckBoxForMake.CheckedChanged, AdditionTextForRange.TextChanged, AdditionTextForRange.Leave,
        CMBCarRulesAdditionsCharactersCodesRange.SelectionChangeCommitted, CheckBoxForRange.CheckedChanged,
        AdditionTextForModel.TextChanged, AdditionTextForModel.Leave, CMBCarRulesAdditionsCharactersCodesModel.SelectionChangeCommitted,
        CheckBoxForModel.CheckedChanged
        ' ImportRules ends enabled only if AllChecksPassed is still True at the end. A failing check
        ' ANDs it with CheckFailed, which is always False. A passing check ANDs it with CheckPassed, which is
        ' always True. So one failure keeps it False for the rest of the run. Example: A picked
        ' and match A empty gives True And True, then True And False = False.
        Dim CheckFailed As Boolean = False
        Dim CheckPassed As Boolean = True
        Dim AllChecksPassed As Boolean = True
        Try
            ' All three final labels are rebuilt before checking, so they match the inputs being
            ' validated. Each UpdateFinal* call does nothing for a box that is not ticked.
            UpdateFinalrange()
            UpdateFinalMake()
            UpdateFinalModel()
            AdditionTextForMake.BackColor = Control.DefaultBackColor

            TranslateRule.Clear()

            If cmbCriteriaA.SelectedIndex = -1 Then
                AllChecksPassed = AllChecksPassed And CheckFailed
                Label4.BackColor = Color.LightCoral
            Else
                AllChecksPassed = AllChecksPassed And CheckPassed
                Label4.BackColor = Control.DefaultBackColor
            End If

            If cmbCriteriaMatchA.SelectedIndex = -1 Then
                AllChecksPassed = AllChecksPassed And CheckFailed
                Label5.BackColor = Color.LightCoral
            Else
                AllChecksPassed = AllChecksPassed And CheckPassed
                Label5.BackColor = Control.DefaultBackColor
            End If

            ' The B checks are skipped when CheckBoxUseOfB is ticked. Their labels keep whatever
            ' color the last run gave them.
            If CheckBoxUseOfB.Checked = False Then
                If cmbCriteriaB.SelectedIndex = -1 Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    Label9.BackColor = Color.LightCoral
                Else
                    AllChecksPassed = AllChecksPassed And CheckPassed
                    Label9.BackColor = Control.DefaultBackColor
                End If

                If cmbCriteriaMatchB.SelectedIndex = -1 Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    Label8.BackColor = Color.LightCoral
                Else
                    AllChecksPassed = AllChecksPassed And CheckPassed
                    Label8.BackColor = Control.DefaultBackColor
                End If

                If CriteriaBTextBoxResults.Text.Length = 0 Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    CriteriaBTextBoxResults.BackColor = Color.LightCoral
                Else
                    AllChecksPassed = AllChecksPassed And CheckPassed
                    CriteriaBTextBoxResults.BackColor = Control.DefaultBackColor
                End If
            End If

            ' Extra text is checked without trimming, so any character makes it count as filled.
            If CheckBoxForMake.Checked Then
                If CMBCarRulesAdditionsCharactersCodesMake.SelectedIndex = -1 Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    CheckBoxForMake.BackColor = Color.LightCoral
                Else
                    AllChecksPassed = AllChecksPassed And CheckPassed
                    CheckBoxForMake.BackColor = Control.DefaultBackColor
                End If
                If String.IsNullOrEmpty(AdditionTextForMake.Text) Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    AdditionTextForMake.BackColor = Color.LightCoral
                Else
                    AdditionTextForMake.BackColor = Control.DefaultBackColor
                End If
            End If
            If CheckBoxForModel.Checked Then
                If CMBCarRulesAdditionsCharactersCodesModel.SelectedIndex = -1 Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    CheckBoxForModel.BackColor = Color.LightCoral
                Else
                    AllChecksPassed = AllChecksPassed And CheckPassed
                    CheckBoxForModel.BackColor = Control.DefaultBackColor
                End If
                If String.IsNullOrEmpty(AdditionTextForModel.Text) Then
                    AdditionTextForModel.BackColor = Color.LightCoral
                    AllChecksPassed = AllChecksPassed And CheckFailed
                Else
                    AdditionTextForModel.BackColor = Control.DefaultBackColor
                    AllChecksPassed = AllChecksPassed And CheckPassed
                End If
            End If
            If CheckBoxForRange.Checked Then
                If CMBCarRulesAdditionsCharactersCodesRange.SelectedIndex = -1 Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    CheckBoxForRange.BackColor = Color.LightCoral
                Else
                    AllChecksPassed = AllChecksPassed And CheckPassed
                    CheckBoxForRange.BackColor = Control.DefaultBackColor
                    AllChecksPassed = AllChecksPassed And True
                End If

                If String.IsNullOrEmpty(AdditionTextForRange.Text) Then
                    AllChecksPassed = AllChecksPassed And CheckFailed
                    AdditionTextForRange.BackColor = Color.LightCoral
                Else
                    AdditionTextForRange.BackColor = Control.DefaultBackColor
                    AllChecksPassed = AllChecksPassed And CheckPassed
                End If
            End If
        Catch ex As Exception
            ' Any exception during validation leaves ImportRules disabled.
            AllChecksPassed = False
        End Try

        ImportRules.Enabled = AllChecksPassed
    End Sub

    ''' <summary>
    ''' SetMake, SetModel and SetRange come from the row cells, not from the Final labels. The extra
    ''' text and join code are sent separately, together with the Altering flags. When a box is not
    ''' ticked, its extra text is Nothing, which InsertNewRules sends as NULL, while its join code
    ''' is 0, which has a value and is sent as 0.
    ''' </summary>
    Private Sub ImportRules_Click(sender As Object, e As EventArgs) Handles ImportRules.Click
        Dim NewRule As New SetNewRuleClass
        NewRule.CarCode = InitLabelType.Text
        NewRule.InitialMake = InitLabelMake.Text
        NewRule.InitialModel = InitLabelModel.Text

        NewRule.ACriteriaWebSeakString = cmbCriteriaA.Text
        NewRule.ACriteriaWebRetrieveString = CriteriaATextBoxResults.Text
        NewRule.ACriteriaAnyRetrieveContent = cmbCriteriaMatchA.SelectedValue

        ' When B is skipped, its two strings are blank and its match is Nothing, so InsertNewRules
        ' sends all three as NULL.
        If CheckBoxUseOfB.Checked = False Then
            NewRule.BCriteriaWebSeakString = cmbCriteriaB.Text
            NewRule.BCriteriaWebRetrieveString = CriteriaBTextBoxResults.Text
            NewRule.BCriteriaAnyRetrieveContent = cmbCriteriaMatchB.SelectedValue
        Else
            NewRule.BCriteriaWebSeakString = ""
            NewRule.BCriteriaWebRetrieveString = ""
            NewRule.BCriteriaAnyRetrieveContent = Nothing
        End If

        NewRule.SetMake = GetCell("Make")
        NewRule.SetModel = GetCell("model")
        NewRule.SetRange = GetCell("Range")

        NewRule.AlteringMake = CheckBoxForMake.Checked
        NewRule.AdditionsToMake = If(CheckBoxForMake.Checked, AdditionTextForMake.Text, Nothing)
        NewRule.JoinCharacterToMakeCode = If(CheckBoxForMake.Checked = True, CMBCarRulesAdditionsCharactersCodesMake.SelectedValue, 0)

        NewRule.AlteringModel = CheckBoxForModel.Checked
        NewRule.AdditionsToModel = If(CheckBoxForModel.Checked, AdditionTextForModel.Text, Nothing)
        NewRule.JoinCharacterToModelCode = If(CheckBoxForModel.Checked = True, CMBCarRulesAdditionsCharactersCodesModel.SelectedValue, 0)

        NewRule.AlteringRange = CheckBoxForRange.Checked
        NewRule.AdditionsToRange = If(CheckBoxForRange.Checked, AdditionTextForRange.Text, Nothing)
        NewRule.JoinCharacterToRangeCode = If(CheckBoxForRange.Checked = True, CMBCarRulesAdditionsCharactersCodesRange.SelectedValue, 0)

        NewIDCreated = InsertNewRules(My.Settings.VehicleStatsConnectionString, NewRule)

        ' A non-negative ID means the procedure returned @NewID. The grid is reloaded and the new
        ' rule highlighted. ImportRules stays disabled until another input event runs
        ' ValidateCombos.
        If NewIDCreated > -1 Then
            TranslateRule.Clear()
            UpdateScreenLog("Η καταχώρηση ολοκληρώθηκε με επιτυχία, ο νέος κωδικός είναι : " & NewIDCreated.ToString, Color.Black)
            LoadRulesData()
            FormatGrid()
            HighLightIt(NewIDCreated)
            ImportRules.Enabled = False
            Exit Sub
        Else
            ' InsertNewRules has already shown its own message box with the SQL detail. This log
            ' line reports the outcome inside the form.
            TranslateRule.Clear()
            UpdateScreenLog("Η καταχώρηση απέτυχε διότι υπάρχει ίδιος κωδικός με αυτά τα στοιχεία.", Color.Red)
            NewIDCreated = -1
        End If
    End Sub

    ''' <summary>
    ''' A negative key only clears the grid selection. Otherwise every row whose ID equals the key
    ''' is painted yellow and bold and deselected, and the grid scrolls to the last such row. The
    ''' styles stay on those row objects until the next LoadRulesData rebinds the grid.
    ''' </summary>
    Public Sub HighLightIt(keyToCheck As Integer)
        If keyToCheck < 0 Then
            DGVrules.ClearSelection()
            Return
        End If

        Dim targetRowIndex As Integer = -1

        For Each row As DataGridViewRow In DGVrules.Rows
            If row.Cells("ID").Value IsNot Nothing AndAlso
           CInt(row.Cells("ID").Value) = keyToCheck Then

                row.DefaultCellStyle.BackColor = Color.Yellow
                row.DefaultCellStyle.Font = New Font(DGVrules.Font, FontStyle.Bold)

                targetRowIndex = row.Index
                row.Selected = False
            End If
        Next

        If targetRowIndex >= 0 Then
            DGVrules.FirstDisplayedScrollingRowIndex = targetRowIndex
        End If
    End Sub

    Private Sub DGVrules_DataBindingComplete(sender As Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DGVrules.DataBindingComplete
        If _PendingHighlightId.HasValue Then
            ' Now the grid refreshed and any style persistence should be gone
            _PendingHighlightId = Nothing
        End If
    End Sub

    Public Function InsertNewRules(connStr As String, Rule As SetNewRuleClass) As Integer
        Dim newId As Integer = -1

        Using conn As New SqlConnection(connStr)
            Using cmd As New SqlCommand("dbo.InsertNewRules2BothTablesSP", conn)
                cmd.CommandType = CommandType.StoredProcedure

                ' ====== ΒΑΣΙΚΑ ======
                cmd.Parameters.AddWithValue("@CarCode",
                If(Not String.IsNullOrWhiteSpace(Rule.CarCode),
                   DirectCast(Rule.CarCode, Object),
                   DBNull.Value))

                ' DirectCast to Object gives both branches of If a common type with DBNull.Value.
                ' AddWithValue then infers each parameter's SQL type from the runtime value.
                cmd.Parameters.AddWithValue("@InitialMake",
                If(Not String.IsNullOrWhiteSpace(Rule.InitialMake),
                   DirectCast(Rule.InitialMake, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@InitialModel",
                If(Not String.IsNullOrWhiteSpace(Rule.InitialModel),
                   DirectCast(Rule.InitialModel, Object),
                   DBNull.Value))

                ' ====== ΚΡΙΤΗΡΙΟ Α ======
                cmd.Parameters.AddWithValue("@ACriteriaWebSeakString",
                If(Not String.IsNullOrWhiteSpace(Rule.ACriteriaWebSeakString),
                   DirectCast(Rule.ACriteriaWebSeakString, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@ACriteriaWebRetrieveString",
                If(Not String.IsNullOrWhiteSpace(Rule.ACriteriaWebRetrieveString),
                   DirectCast(Rule.ACriteriaWebRetrieveString, Object),
                   DBNull.Value))

                ' A match value of Nothing has no value, so the procedure gets NULL rather than 0.
                cmd.Parameters.AddWithValue("@ACriteriaAnyRetrieveContent",
                If(Rule.ACriteriaAnyRetrieveContent.HasValue,
                   DirectCast(Rule.ACriteriaAnyRetrieveContent.Value, Object),
                   DBNull.Value))

                ' ====== ΚΡΙΤΗΡΙΟ Β (Nullable) ======
                cmd.Parameters.AddWithValue("@BCriteriaWebSeakString",
                If(Not String.IsNullOrWhiteSpace(Rule.BCriteriaWebSeakString),
                   DirectCast(Rule.BCriteriaWebSeakString, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@BCriteriaWebRetrieveString",
                If(Not String.IsNullOrWhiteSpace(Rule.BCriteriaWebRetrieveString),
                   DirectCast(Rule.BCriteriaWebRetrieveString, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@BCriteriaAnyRetrieveContent",
                If(Rule.BCriteriaAnyRetrieveContent.HasValue,
                   DirectCast(Rule.BCriteriaAnyRetrieveContent.Value, Object),
                   DBNull.Value))

                ' ====== ΤΕΛΙΚΕΣ ΤΙΜΕΣ ======
                cmd.Parameters.AddWithValue("@SetMake",
                If(Not String.IsNullOrWhiteSpace(Rule.SetMake),
                   DirectCast(Rule.SetMake, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@SetModel",
                If(Not String.IsNullOrWhiteSpace(Rule.SetModel),
                   DirectCast(Rule.SetModel, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@SetRange",
                If(Not String.IsNullOrWhiteSpace(Rule.SetRange),
                   DirectCast(Rule.SetRange, Object),
                   DBNull.Value))

                ' ====== ΜΕΤΑΒΟΛΕΣ ΟΝΟΜΑΤΟΣ ======
                cmd.Parameters.AddWithValue("@AlteringMake",
                If(Rule.AlteringMake.HasValue,
                   DirectCast(Rule.AlteringMake.Value, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@AdditionsToMake",
                If(Not String.IsNullOrWhiteSpace(Rule.AdditionsToMake),
                   DirectCast(Rule.AdditionsToMake, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@JoinCharacterToMakeCode",
                If(Rule.JoinCharacterToMakeCode.HasValue,
                   DirectCast(Rule.JoinCharacterToMakeCode.Value, Object),
                   DBNull.Value))

                ' ====== ΜΕΤΑΒΟΛΕΣ ΜΟΝΤΕΛΟΥ ======
                cmd.Parameters.AddWithValue("@AlteringModel",
                If(Rule.AlteringModel.HasValue,
                   DirectCast(Rule.AlteringModel.Value, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@AdditionsToModel",
                If(Not String.IsNullOrWhiteSpace(Rule.AdditionsToModel),
                   DirectCast(Rule.AdditionsToModel, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@JoinCharacterToModelCode",
                If(Rule.JoinCharacterToModelCode.HasValue,
                   DirectCast(Rule.JoinCharacterToModelCode.Value, Object),
                   DBNull.Value))

                ' ====== ΜΕΤΑΒΟΛΕΣ ΕΜΒΑΣ ======
                cmd.Parameters.AddWithValue("@AlteringRange",
                If(Rule.AlteringRange.HasValue,
                   DirectCast(Rule.AlteringRange.Value, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@AdditionsToRange",
                If(Not String.IsNullOrWhiteSpace(Rule.AdditionsToRange),
                   DirectCast(Rule.AdditionsToRange, Object),
                   DBNull.Value))

                cmd.Parameters.AddWithValue("@JoinCharacterToRangeCode",
                If(Rule.JoinCharacterToRangeCode.HasValue,
                   DirectCast(Rule.JoinCharacterToRangeCode.Value, Object),
                   DBNull.Value))

                ' ====== ΕΞΟΔΟΣ ======
                Dim outParam As New SqlParameter("@NewID", SqlDbType.Int) With {.Direction = ParameterDirection.Output}
                ' The output parameter gets its value only after ExecuteNonQuery returns.
                cmd.Parameters.Add(outParam)

                Try
                    conn.Open()
                    cmd.ExecuteNonQuery()

                    ' A procedure that ends without setting @NewID leaves DBNull here, so newId
                    ' stays -1.
                    If outParam.Value IsNot Nothing AndAlso outParam.Value IsNot DBNull.Value Then
                        newId = Convert.ToInt32(outParam.Value)
                    End If

                Catch ex As SqlException
                    ' 2601 and 2627 are SQL Server's duplicate-key errors for a unique index and a
                    ' unique constraint. 50000 to 50002 are user-raised error numbers, and their
                    ' text is shown as it stands. In every case newId stays -1.
                    Select Case ex.Number
                        Case 2601, 2627
                            MessageBox.Show("Ο κανόνας ήδη υπάρχει με άλλον κωδικό (unique index violation).", "Ο κανόνας ήδη υπάρχει.", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Case 50000 To 50002
                            MessageBox.Show(ex.Message, "Ο κανόνας ήδη υπάρχει με άλλον κωδικό", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Case Else
                            MessageBox.Show("SQL error: " & ex.Message, "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Select
                Catch ex As Exception
                    MessageBox.Show("Excpetion error Adding Rule : " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End Using
        End Using

        Return newId
    End Function

    ''' <summary>
    ''' Appends the line with no line break; both callers clear TranslateRule first. The appended
    ''' range is selected so that only it takes the color. The caret then moves to the end and the
    ''' box scrolls so the new text is visible.
    ''' </summary>
    Public Sub UpdateScreenLog(line As String, color As System.Drawing.Color)
        Dim StartingPosition As Integer = TranslateRule.TextLength
        TranslateRule.AppendText(line)
        TranslateRule.Select(StartingPosition, line.Length)
        TranslateRule.SelectionColor = color ' this colors just the selected text, so the start must be changed, too
        TranslateRule.SelectionStart = TranslateRule.TextLength
        TranslateRule.ScrollToCaret()
    End Sub

    Private Sub cmbCriteriaB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCriteriaB.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Deactivates the first selected grid row through DeactivateCarRuleSP after an OK/Cancel
    ''' confirmation, then reloads the grid. MsgBox returns a MsgBoxResult, and comparing it with
    ''' DialogResult.OK works because both enums use 1 for OK. Failures outside the inner Try, such
    ''' as an ID that cannot convert, end in the empty outer Catch.
    ''' </summary>
    Private Sub RuleDisposeButton_Click(sender As Object, e As EventArgs) Handles RuleDisposeButton.Click
        Dim SelectedID As Integer = -1
        Dim result As DialogResult = DialogResult

        Try
            If DGVrules.SelectedRows.Count > 0 Then
                SelectedID = Convert.ToInt32(DGVrules.SelectedRows(0).Cells("ID").Value)

                Dim AlertStr As String = "Θα πραγματοποιηθεί διαγραφή του συγκεκριμένου κωδικού ID = " & SelectedID.ToString & vbNewLine & vbNewLine &
                    "Επιβεβαιώνετε την διαγραφή ?"
                result = MsgBox(AlertStr, MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Επιλογή από τον χρήστη")

                If result = DialogResult.OK Then
                    Dim RowsUpdatedResult As Integer = 0

                    Using conn As New SqlConnection(My.Settings.VehicleStatsConnectionString)
                        Using cmd As New SqlCommand("DeactivateCarRuleSP", conn)
                            cmd.CommandType = CommandType.StoredProcedure
                            ' The procedure reports through @RowsUpdatedFromCarRulesTable how many
                            ' rows it changed, and that count is shown to the user. NULL is shown
                            ' as 0.
                            cmd.Parameters.AddWithValue("@Id", SelectedID)

                            Dim CountOfChangedRecordsOut As New SqlParameter("@RowsUpdatedFromCarRulesTable", SqlDbType.Int) With {.Direction = ParameterDirection.Output}
                            cmd.Parameters.Add(CountOfChangedRecordsOut)

                            Try
                                conn.Open()
                                cmd.ExecuteNonQuery()

                                If CountOfChangedRecordsOut.Value IsNot Nothing AndAlso CountOfChangedRecordsOut.Value IsNot DBNull.Value Then
                                    RowsUpdatedResult = Convert.ToInt32(CountOfChangedRecordsOut.Value)
                                End If

                                ' DeleteID is set before the message and the reload, so it holds
                                ' the ID even if a later step throws.
                                DeleteID = SelectedID
                                MessageBox.Show("Έχει ολοκληρωθεί η διαγραφή του κανόνα , με αφαίρεση " & RowsUpdatedResult.ToString & " εγγραφής." & vbCrLf &
                                "Θα γίνει αυτόματη ανανέωση του πίνακα.",
                                "Κανόνας απενεργοποιήθηκε.", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                LoadRulesData()
                                FormatGrid()
                                HighLightIt(-1)
                                ' A form opened without a correlation row marks the deactivation
                                ' in IsruleDeletedFromTheOutsideOfTheGrid.
                                If _RowFromCorrelation Is Nothing Then
                                    IsruleDeletedFromTheOutsideOfTheGrid = True
                                End If

                            Catch ex As SqlException
                                ' Procedure-raised errors 50000 to 50002 are shown as warnings
                                ' with their own text. Any other SQL error is shown as a database
                                ' error.
                                Select Case ex.Number
                                    Case 50000 To 50002
                                        MessageBox.Show(ex.Message, "Πρόβλημα στην απενεργοποίηση κανόνα", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Case Else
                                        MessageBox.Show("SQL error: " & ex.Message, "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Select
                            Catch ex As Exception
                                MessageBox.Show("Exception error deactivating rule: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                IsruleDeletedFromTheOutsideOfTheGrid = False
                            End Try
                        End Using
                    End Using
                ElseIf result = DialogResult.Cancel Then
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the CheckNewRulesForm default instance modally, so this form waits until it closes.
    ''' </summary>
    Private Sub CheckRulesButton_Click(sender As Object, e As EventArgs) Handles CheckRulesButton.Click
        CheckNewRulesForm.ShowDialog()
    End Sub
End Class
