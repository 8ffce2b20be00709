Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Windows.Forms.DataVisualization.Charting
Imports HtmlAgilityPack
Imports itextsharp.text.pdf
Imports Microsoft.Web.WebView2.Core
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private ViewRecordsNeededForCorrelationsCHK As New CheckBox
    Private SelectAllCHK As New CheckBox
    Private PreSelectRunRulesCHK As New CheckBox
    Private NewDataBindingSource As New BindingSource
    Private CarRelationDictionary As New Dictionary(Of String, List(Of Object)) 'Will be used in seeking new car models on the web about specific make.

    Private SeekingStringsFromwebtaoTuple As New Tuple(Of String, String, String)("", "", "")
    'Item1: is the 'makemodel', 'desired characteristic to search in site', and the 'value to be searched'.
    'Item2: is the 'makemodel', 'alternate desired characteristic to search in site', and the 'value to be searched'.
    'Item3: is the 'makemodelsastored_SearchStringForThisVariable' need change (from world variable to stored variable)


    Private FuelChargingRepositoryObject As New FuelChargingRepositoryClass(My.Settings.VehicleStatsConnectionString)
    Private FuelRulesDictionary As New Dictionary(Of Integer, FuelChargingInfoClass)

    Private ModelAlteringRulesBasedOnFuelObject As New ModelAlteringRulesBasedOnFuelClass
    Private ModelAlteringRulesBasedOnFuelClassDictionary As New Dictionary(Of Integer, ModelAlteringRulesBasedOnFuelClass)
    Private ReturnedIDMakeModelDictionary As New Dictionary(Of Integer, List(Of (ModelAlteringRulesID As Integer, IDModelAlteringRulesBasedOnFuelClass As Integer, Make As String, Model As String, NewModel As String)))


    Private ReadOnly ImportedCells As New Dictionary(Of String, String)
    <DllImport("user32.dll", EntryPoint:="SendMessage")>
    Private Shared Function SendMessage(hWnd As IntPtr, msg As Integer,
                                    wParam As Integer, lParam As Integer) As IntPtr
    End Function

    Private Const WM_SETREDRAW As Integer = &HB
    Public DistinctMakeModelRangeDictionary As New Dictionary(Of String, DataTable) 'Store the selection of user about a specific model that needs modification (OK Button)
    Public UserSelectionsOnCellsDictionary As New Dictionary(Of Integer, CarRulesClass) 'Store the selection of user about a specific model that needs modification (OK Button)

    Private EditableFuelCode As New Dictionary(Of String, Boolean)
    Private EditableCarTypeCode As New Dictionary(Of String, Boolean)

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.NewDataAVGView = New Zuby.ADGV.AdvancedDataGridView()
        Me.WebView22 = New Microsoft.Web.WebView2.WinForms.WebView2()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExecuteRules = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewLibraryForm = New System.Windows.Forms.ToolStripButton()
        Me.RulesFormButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripUpdateAllRev = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewChangesMadeInCorrelations = New System.Windows.Forms.ToolStripButton()
        Me.eisagogioximatwndiagwnismou = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripRefresh = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparatorDynamicFeatures = New System.Windows.Forms.ToolStripSeparator()
        Me.LegendButton = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.NewDataAVGView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WebView22, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel, Me.ToolStripProgressBar})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 662)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1402, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(67, 17)
        Me.StatusLabel.Text = "StatusLabel"
        '
        'StatusSQLLabel
        '
        Me.StatusSQLLabel.Name = "StatusSQLLabel"
        Me.StatusSQLLabel.Size = New System.Drawing.Size(12, 17)
        Me.StatusSQLLabel.Text = "-"
        '
        'ToolStripProgressBar
        '
        Me.ToolStripProgressBar.Name = "ToolStripProgressBar"
        Me.ToolStripProgressBar.RightToLeftLayout = True
        Me.ToolStripProgressBar.Size = New System.Drawing.Size(500, 16)
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.SplitContainer1)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1402, 620)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 16)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.NewDataAVGView)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.WebView22)
        Me.SplitContainer1.Size = New System.Drawing.Size(1396, 601)
        Me.SplitContainer1.SplitterDistance = 452
        Me.SplitContainer1.TabIndex = 0
        '
        'NewDataAVGView
        '
        Me.NewDataAVGView.AllowUserToAddRows = False
        Me.NewDataAVGView.AllowUserToDeleteRows = False
        Me.NewDataAVGView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NewDataAVGView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.NewDataAVGView.FilterAndSortEnabled = True
        Me.NewDataAVGView.FilterStringChangedInvokeBeforeDatasourceUpdate = True
        Me.NewDataAVGView.Location = New System.Drawing.Point(3, 3)
        Me.NewDataAVGView.MaxFilterButtonImageHeight = 23
        Me.NewDataAVGView.MultiSelect = False
        Me.NewDataAVGView.Name = "NewDataAVGView"
        Me.NewDataAVGView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NewDataAVGView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.NewDataAVGView.Size = New System.Drawing.Size(1390, 446)
        Me.NewDataAVGView.SortStringChangedInvokeBeforeDatasourceUpdate = True
        Me.NewDataAVGView.TabIndex = 1
        '
        'WebView22
        '
        Me.WebView22.AllowExternalDrop = True
        Me.WebView22.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebView22.CreationProperties = Nothing
        Me.WebView22.DefaultBackgroundColor = System.Drawing.Color.White
        Me.WebView22.Location = New System.Drawing.Point(3, 3)
        Me.WebView22.Name = "WebView22"
        Me.WebView22.Size = New System.Drawing.Size(1390, 139)
        Me.WebView22.TabIndex = 0
        Me.WebView22.ZoomFactor = 1.0R
        '
        'MainToolStrip
        '
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.ExecuteRules, Me.ToolStripSeparator3, Me.ViewLibraryForm, Me.RulesFormButton, Me.ToolStripSeparator5, Me.ToolStripUpdateAllRev, Me.ToolStripSeparator2, Me.ViewChangesMadeInCorrelations, Me.eisagogioximatwndiagwnismou, Me.ToolStripSeparator4, Me.ToolStripRefresh, Me.ToolStripSeparatorDynamicFeatures, Me.LegendButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(1402, 39)
        Me.MainToolStrip.TabIndex = 3
        '
        'ExitToolTipButton
        '
        Me.ExitToolTipButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExitToolTipButton.Image = My.Resources.Resources.Exit2
        Me.ExitToolTipButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExitToolTipButton.Name = "ExitToolTipButton"
        Me.ExitToolTipButton.Size = New System.Drawing.Size(36, 36)
        Me.ExitToolTipButton.Text = "Exit"
        Me.ExitToolTipButton.ToolTipText = "Έξοδος από την φόρμα"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'ExecuteRules
        '
        Me.ExecuteRules.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExecuteRules.Image = My.Resources.Resources.Analyse
        Me.ExecuteRules.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExecuteRules.Name = "ExecuteRules"
        Me.ExecuteRules.Size = New System.Drawing.Size(36, 36)
        Me.ExecuteRules.Text = "ExecuteRules"
        Me.ExecuteRules.ToolTipText = "Εφαρμογή κανόνων."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 39)
        '
        'ViewLibraryForm
        '
        Me.ViewLibraryForm.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ViewLibraryForm.Image = My.Resources.Resources.LibraryCars
        Me.ViewLibraryForm.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ViewLibraryForm.Name = "ViewLibraryForm"
        Me.ViewLibraryForm.Size = New System.Drawing.Size(36, 36)
        Me.ViewLibraryForm.Text = "ViewLibraryForm"
        Me.ViewLibraryForm.ToolTipText = "Εμφάνιση φόρμας (All Rev)"
        '
        'RulesFormButton
        '
        Me.RulesFormButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RulesFormButton.Image = My.Resources.Resources.Rules
        Me.RulesFormButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RulesFormButton.Name = "RulesFormButton"
        Me.RulesFormButton.Size = New System.Drawing.Size(36, 36)
        Me.RulesFormButton.Text = "Κανόνες"
        Me.RulesFormButton.ToolTipText = "Άνοιγμα φόρμας κανόνων."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 39)
        '
        'ToolStripUpdateAllRev
        '
        Me.ToolStripUpdateAllRev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripUpdateAllRev.Image = CType(resources.GetObject("ToolStripUpdateAllRev.Image"), System.Drawing.Image)
        Me.ToolStripUpdateAllRev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripUpdateAllRev.Name = "ToolStripUpdateAllRev"
        Me.ToolStripUpdateAllRev.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripUpdateAllRev.Text = "ToolStripUpdateAllRev"
        Me.ToolStripUpdateAllRev.ToolTipText = "Μεταφορά δεδομένων στην βάση."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'ViewChangesMadeInCorrelations
        '
        Me.ViewChangesMadeInCorrelations.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ViewChangesMadeInCorrelations.Image = My.Resources.Resources.Changes
        Me.ViewChangesMadeInCorrelations.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ViewChangesMadeInCorrelations.Name = "ViewChangesMadeInCorrelations"
        Me.ViewChangesMadeInCorrelations.Size = New System.Drawing.Size(36, 36)
        Me.ViewChangesMadeInCorrelations.Text = "ToolStripButton1"
        Me.ViewChangesMadeInCorrelations.ToolTipText = "Φόρμα εμφάνισης διαφορών."
        '
        'eisagogioximatwndiagwnismou
        '
        Me.eisagogioximatwndiagwnismou.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.eisagogioximatwndiagwnismou.Image = My.Resources.Resources.AddIcon
        Me.eisagogioximatwndiagwnismou.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.eisagogioximatwndiagwnismou.Name = "eisagogioximatwndiagwnismou"
        Me.eisagogioximatwndiagwnismou.Size = New System.Drawing.Size(36, 36)
        Me.eisagogioximatwndiagwnismou.Text = "Εισαγωγή οχημάτων διαγωνισμού"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 39)
        '
        'ToolStripRefresh
        '
        Me.ToolStripRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripRefresh.Image = CType(resources.GetObject("ToolStripRefresh.Image"), System.Drawing.Image)
        Me.ToolStripRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripRefresh.Name = "ToolStripRefresh"
        Me.ToolStripRefresh.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripRefresh.Text = "ToolStripButton1"
        Me.ToolStripRefresh.ToolTipText = "Ανανέωση στοιχείων"
        '
        'ToolStripSeparatorDynamicFeatures
        '
        Me.ToolStripSeparatorDynamicFeatures.Name = "ToolStripSeparatorDynamicFeatures"
        Me.ToolStripSeparatorDynamicFeatures.Size = New System.Drawing.Size(6, 39)
        '
        'LegendButton
        '
        Me.LegendButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.LegendButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LegendButton.Image = My.Resources.Resources.BookOfLegend
        Me.LegendButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LegendButton.Name = "LegendButton"
        Me.LegendButton.Size = New System.Drawing.Size(36, 36)
        Me.LegendButton.Text = "LegendButton"
        Me.LegendButton.ToolTipText = "Επεξήγηση χρωμάτων στον πίνακα."
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1402, 684)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "mang"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.NewDataAVGView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WebView22, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
