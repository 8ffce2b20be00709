' Shows a dictionary of CarRulesClass entries in a grid and marks which values differ. Load puts
' the assembly version in the title and binds the dictionary values, so callers must fill
' UserSelectionsOnCellsDictionary before the form loads. After binding, the form hides helper
' columns and runs ColorizeDifferences, which looks up each row's ID in the same dictionary.
' HighLightIt and HighLightItMultipleEntries can be called later to paint chosen rows yellow and
' bold.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports VehicleStats.DatagridHelper
Imports VehicleStats.VMRules
Imports Zuby.ADGV

Public Class ChangesForm
    ''' <summary>
    ''' Each key must equal the "ID" value its entry shows in the grid. ColorizeDifferences indexes
    ''' the dictionary by that ID, so a row whose ID is not a key throws.
    ''' </summary>
    Public UserSelectionsOnCellsDictionary As Dictionary(Of Integer, CarRulesClass) = New Dictionary(Of Integer, CarRulesClass)

    Private Sub ChangesForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim MyDllVersionVeh As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = "Φόρμα παρουσιάσης μεταβολών στις συσχετίσεις : " + MyDllVersionVeh.Major.ToString + "." + MyDllVersionVeh.Minor.ToString + "." + MyDllVersionVeh.Build.ToString + "." + MyDllVersionVeh.Revision.ToString
        LoadDictionaryIntoGrid()
    End Sub

    ''' <summary>
    ''' Does nothing for a key that is not in the dictionary. Otherwise it paints the first row
    ''' whose ID matches and then stops.
    ''' </summary>
    Public Sub HighLightIt(keyToCheck As Integer)
        Dim WhatChanged As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean)

        If UserSelectionsOnCellsDictionary.ContainsKey(keyToCheck) Then
            WhatChanged = DirectCast(UserSelectionsOnCellsDictionary(keyToCheck).WhatIsChanged, Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean))
            For Each row As DataGridViewRow In ChangesDGV.Rows
                ' The Nothing check skips rows with an empty ID before CInt converts the value.
                If row.Cells("ID").Value IsNot Nothing AndAlso CInt(row.Cells("ID").Value) = keyToCheck Then
                    row.DefaultCellStyle.BackColor = Color.Yellow
                    row.DefaultCellStyle.Font = New Font(ChangesDGV.Font, FontStyle.Bold)
                    Exit For
                End If
            Next row
        End If
    End Sub

    ''' <summary>
    ''' Keys that are missing are skipped. Each key scans every row again.
    ''' </summary>
    Public Sub HighLightItMultipleEntries(keyList As List(Of Integer))
        For Each specificKey As Integer In keyList
            HighLightIt(specificKey)
        Next
    End Sub


    Public Sub LoadDictionaryIntoGrid()
        ChangesDGV.AutoGenerateColumns = True
        ' ToList copies the current values, so later edits to the dictionary appear only after
        ' this method runs again.
        ChangesDGV.DataSource = UserSelectionsOnCellsDictionary.Values.ToList

        With ChangesDGV
            ' Each Contains check lets a missing property column pass without an exception.
            If .Columns.Contains("CriteriaWebSeakString") Then .Columns("CriteriaWebSeakString").Visible = False
            If .Columns.Contains("CriteriaWebRetrieveString") Then .Columns("CriteriaWebRetrieveString").Visible = False
            If .Columns.Contains("CriteriaAnyRetrieveContent") Then .Columns("CriteriaAnyRetrieveContent").Visible = False
            If .Columns.Contains("SearchingDefinition") Then .Columns("SearchingDefinition").Visible = False
            If .Columns.Contains("SearchingCommand") Then .Columns("SearchingCommand").Visible = False
            If .Columns.Contains("CNTPerID") Then .Columns("CNTPerID").Visible = False
        End With
        ' Column widths fit all cells while row height stays fixed. With wrapping off, long text
        ' stays on one line.
        ChangesDGV.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        ChangesDGV.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        ChangesDGV.DefaultCellStyle.WrapMode = DataGridViewTriState.False

        ' Runs after binding because coloring needs the rows to exist.
        ColorizeDifferences(ChangesDGV)
    End Sub

    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Azure marks the original-value cells whose flag in WhatIsChanged is False. LightYellow marks
    ''' Set cells whose text differs from the matching original. A Set cell is reset to White when
    ''' it is empty or equal, which clears color from an earlier run.
    ''' </summary>
    Public Sub ColorizeDifferences(dgv As DataGridView)
        For Each row As DataGridViewRow In dgv.Rows
            If row.IsNewRow Then Continue For ' Skip the new row placeholder

            ' WhatIsChanged must hold a five-Boolean tuple or DirectCast throws. The fifth item is
            ' not read here.
            Dim criteriaResults As Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean) =
            DirectCast(UserSelectionsOnCellsDictionary(CInt(row.Cells("ID").Value)).WhatIsChanged, Tuple(Of Boolean, Boolean, Boolean, Boolean, Boolean))

            ' Item1 through Item4 map in order to CarCode, InitialMake, InitialModel and
            ' InitialRange.
            If criteriaResults.Item1 = False Then
                row.Cells("CarCode").Style.BackColor = Color.Azure
            End If
            If criteriaResults.Item2 = False Then
                row.Cells("InitialMake").Style.BackColor = Color.Azure
            End If
            If criteriaResults.Item3 = False Then
                row.Cells("InitialModel").Style.BackColor = Color.Azure
            End If
            If criteriaResults.Item4 = False Then
                row.Cells("InitialRange").Style.BackColor = Color.Azure
            End If

            ' Color differently cells of the same row with content that do not match each other
            If row.Cells("SetCarCode").Value Is Nothing Then
                row.Cells("SetCarCode").Style.BackColor = Color.White
            Else

                ' SetCarCode is compared with CarCode, not with an Initial column. For example,
                ' "A12" against "A13" gives LightYellow and equal text gives White.
                If row.Cells("SetCarCode").Value?.ToString() <> row.Cells("CarCode").Value?.ToString() Then
                    row.Cells("SetCarCode").Style.BackColor = Color.LightYellow
                Else
                    row.Cells("SetCarCode").Style.BackColor = Color.White
                End If
            End If

            If row.Cells("SetMake").Value Is Nothing Then
                row.Cells("SetMake").Style.BackColor = Color.White
            Else
                If row.Cells("SetMake").Value?.ToString() <> row.Cells("InitialMake").Value?.ToString() Then
                    row.Cells("SetMake").Style.BackColor = Color.LightYellow
                Else
                    row.Cells("SetMake").Style.BackColor = Color.White
                End If
            End If
            If row.Cells("SetModel").Value Is Nothing Then
                row.Cells("SetModel").Style.BackColor = Color.White
            Else
                If row.Cells("SetModel").Value?.ToString() <> row.Cells("InitialModel").Value?.ToString() Then
                    row.Cells("SetModel").Style.BackColor = Color.LightYellow
                Else
                    row.Cells("SetModel").Style.BackColor = Color.White
                End If
            End If
            If row.Cells("SetRange").Value Is Nothing Then
                row.Cells("SetRange").Style.BackColor = Color.White
            Else
                If row.Cells("SetRange").Value?.ToString() <> row.Cells("InitialRange").Value?.ToString() Then
                    row.Cells("SetRange").Style.BackColor = Color.LightYellow
                Else
                    row.Cells("SetRange").Style.BackColor = Color.White
                End If
            End If
            If row.Cells("SetFuelCode").Value Is Nothing Then
                row.Cells("SetFuelCode").Style.BackColor = Color.White
            Else
                ' Fuel code is compared with InitialFuelCode, but no flag above gives
                ' InitialFuelCode an Azure mark.
                If row.Cells("SetFuelCode").Value?.ToString() <> row.Cells("InitialFuelCode").Value?.ToString() Then
                    row.Cells("SetFuelCode").Style.BackColor = Color.LightYellow
                Else
                    row.Cells("SetFuelCode").Style.BackColor = Color.White
                End If
            End If
        Next row
    End Sub
End Class
