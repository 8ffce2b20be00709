<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private MSG As String = String.Empty
    Private SavedCursor As Cursor
    Private ViewRecordsNeededForCorrelationsCHK As CheckBox = New CheckBox()
    Private SelectAllCHK As CheckBox = New CheckBox()
    Private PreSelectRunRulesCHK As CheckBox = New CheckBox()
    Private NewDataBindingSource As BindingSource = New BindingSource()
    Private SeekingStringsFromwebtaoTuple As Tuple(Of String, String, String) = New Tuple(Of String, String, String)("", "", "")
    Private KWattWordDefineWhenAlteringElectric As String = String.Empty
    Private SelectionFormInstance As SelectionForm
    Private ChangesFormInstance As ChangesForm
    Private FuelChargingRepositoryObject As FuelChargingRepositoryClass = New FuelChargingRepositoryClass(My.Settings.VehicleStatsConnectionString)
    Private FuelRulesDictionary As Dictionary(Of Integer, FuelChargingInfoClass) = New Dictionary(Of Integer, FuelChargingInfoClass)()
    Private ModelAlteringRulesBasedOnFuelObject As ModelAlteringRulesBasedOnFuelClass = New ModelAlteringRulesBasedOnFuelClass()
    Private ModelAlteringRulesBasedOnFuelClassDictionary As Dictionary(Of Integer, ModelAlteringRulesBasedOnFuelClass) = New Dictionary(Of Integer, ModelAlteringRulesBasedOnFuelClass)()
    Private ReturnedIDMakeModelDictionary As Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String))) = New Dictionary(Of Integer, List(Of (Integer, Integer, String, String, String)))()
    Private LoadedDailyTaxDates As HashSet(Of DateTime)
    Private _viewChkHost As ToolStripControlHost
    Private _SelectedDateFromDailyTaxString As String
    Private _SelectedDateFromDailyTax As DateTime
    Private _DoesTheRuleCodeIsBeenExecuted As Boolean
    Public Event DoesTheRuleCodeIsBeenExecutedEvent As DoesTheRuleCodeIsBeenExecutedEventEventHandler
    Private _lastRightClickedCell As DataGridViewCell
    Private dd As ToolStripDropDown
    Private _calendarSetupDone As Boolean = False
    Private ReadOnly ImportedCells As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    Private Const WM_SETREDRAW As Integer = 11
    Private _suppressHandlers As Boolean = False
    Public DistinctMakeModelRangeDictionary As Dictionary(Of String, DataTable) = New Dictionary(Of String, DataTable)()
    Public UserSelectionsOnCellsDictionary As Dictionary(Of Integer, CarRulesClass) = New Dictionary(Of Integer, CarRulesClass)()
    Private EditableFuelCode As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)()
    Private EditableCarTypeCode As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)()
    Private Const ValueSeekingInWebtaoConst As Integer = 1000

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage")> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
    End Function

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
    Private components As System.ComponentModel.IContainer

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
        Me.ToolStripUpdateAllRev.ToolTipText = "Μεταφορά δεδομένων στην στον AllRev πίνακα"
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
        Me.Text = "main"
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

    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents StatusLabel As ToolStripStatusLabel
    Friend WithEvents StatusSQLLabel As ToolStripStatusLabel
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ExecuteRules As ToolStripButton
    Friend WithEvents NewDataAVGView As Zuby.ADGV.AdvancedDataGridView
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ViewLibraryForm As ToolStripButton
    Friend WithEvents WebView22 As Microsoft.Web.WebView2.WinForms.WebView2
    Friend WithEvents ToolStripProgressBar As ToolStripProgressBar
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents ToolStripUpdateAllRev As ToolStripButton
    Friend WithEvents ToolStripRefresh As ToolStripButton
    Friend WithEvents ToolStripSeparatorDynamicFeatures As ToolStripSeparator
    Friend WithEvents ViewChangesMadeInCorrelations As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents RulesFormButton As ToolStripButton
    Friend WithEvents eisagogioximatwndiagwnismou As ToolStripButton
    Friend WithEvents LegendButton As ToolStripButton

End Class
