<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddNewCarForm
    Inherits System.Windows.Forms.Form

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddNewCarForm))
        Me.LibraryStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImportData = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteSelectedRecords = New System.Windows.Forms.ToolStripButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CO2 = New System.Windows.Forms.TextBox()
        Me.EkpompiKausaeriwn = New System.Windows.Forms.Label()
        Me.fuelcmb = New System.Windows.Forms.ComboBox()
        Me.hmerominiataxinomisis = New System.Windows.Forms.TextBox()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.plithostaxinomisis = New System.Windows.Forms.TextBox()
        Me.portes = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.KodikosEtairias = New System.Windows.Forms.TextBox()
        Me.ArithmosEpibaton = New System.Windows.Forms.TextBox()
        Me.Meiktobaros = New System.Windows.Forms.TextBox()
        Me.Kulindrismos = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.LabelArithmosEpibaton = New System.Windows.Forms.Label()
        Me.LabelMeiktobaros = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rangecmb = New System.Windows.Forms.ComboBox()
        Me.modelcmb = New System.Windows.Forms.ComboBox()
        Me.makecmb = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.KwdikosTypou = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.kodikosergostasiou = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.KodikosOximatosCMB = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.KodikosPerioxis = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TenderDGV = New Zuby.ADGV.AdvancedDataGridView()
        Me.NewCarsADV = New Zuby.ADGV.AdvancedDataGridView()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.LibraryStatusStrip.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.TenderDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewCarsADV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LibraryStatusStrip
        '
        Me.LibraryStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel})
        Me.LibraryStatusStrip.Location = New System.Drawing.Point(0, 695)
        Me.LibraryStatusStrip.Name = "LibraryStatusStrip"
        Me.LibraryStatusStrip.Size = New System.Drawing.Size(1583, 22)
        Me.LibraryStatusStrip.TabIndex = 10
        Me.LibraryStatusStrip.Text = "StatusStrip1"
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
        'MainToolStrip
        '
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.ImportData, Me.ToolStripSeparator2, Me.DeleteSelectedRecords})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(1583, 39)
        Me.MainToolStrip.TabIndex = 9
        '
        'ExitToolTipButton
        '
        Me.ExitToolTipButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExitToolTipButton.Image = My.Resources.Resources.Exit2
        Me.ExitToolTipButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExitToolTipButton.Name = "ExitToolTipButton"
        Me.ExitToolTipButton.Size = New System.Drawing.Size(36, 36)
        Me.ExitToolTipButton.Text = "Exit"
        Me.ExitToolTipButton.ToolTipText = "Exit "
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'ImportData
        '
        Me.ImportData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ImportData.Image = My.Resources.Resources.data_download_18280516
        Me.ImportData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ImportData.Name = "ImportData"
        Me.ImportData.Size = New System.Drawing.Size(36, 36)
        Me.ImportData.Text = "Καταχώρηση στοιχείων."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'DeleteSelectedRecords
        '
        Me.DeleteSelectedRecords.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DeleteSelectedRecords.Image = My.Resources.Resources.delete_8651783
        Me.DeleteSelectedRecords.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteSelectedRecords.Name = "DeleteSelectedRecords"
        Me.DeleteSelectedRecords.Size = New System.Drawing.Size(36, 36)
        Me.DeleteSelectedRecords.Text = "ToolStripButton1"
        Me.DeleteSelectedRecords.ToolTipText = "Διαγραφή επιλεγμένων εγγραφών"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SplitContainer1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1583, 656)
        Me.GroupBox1.TabIndex = 11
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
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TenderDGV)
        Me.SplitContainer1.Panel2.Controls.Add(Me.NewCarsADV)
        Me.SplitContainer1.Size = New System.Drawing.Size(1577, 637)
        Me.SplitContainer1.SplitterDistance = 316
        Me.SplitContainer1.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CO2)
        Me.GroupBox2.Controls.Add(Me.EkpompiKausaeriwn)
        Me.GroupBox2.Controls.Add(Me.fuelcmb)
        Me.GroupBox2.Controls.Add(Me.hmerominiataxinomisis)
        Me.GroupBox2.Controls.Add(Me.MonthCalendar1)
        Me.GroupBox2.Controls.Add(Me.plithostaxinomisis)
        Me.GroupBox2.Controls.Add(Me.portes)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.KodikosEtairias)
        Me.GroupBox2.Controls.Add(Me.ArithmosEpibaton)
        Me.GroupBox2.Controls.Add(Me.Meiktobaros)
        Me.GroupBox2.Controls.Add(Me.Kulindrismos)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.LabelArithmosEpibaton)
        Me.GroupBox2.Controls.Add(Me.LabelMeiktobaros)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.rangecmb)
        Me.GroupBox2.Controls.Add(Me.modelcmb)
        Me.GroupBox2.Controls.Add(Me.makecmb)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.KwdikosTypou)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.kodikosergostasiou)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.KodikosOximatosCMB)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.KodikosPerioxis)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1577, 316)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'CO2
        '
        Me.CO2.Location = New System.Drawing.Point(910, 142)
        Me.CO2.MaxLength = 3
        Me.CO2.Name = "CO2"
        Me.CO2.Size = New System.Drawing.Size(180, 20)
        Me.CO2.TabIndex = 33
        '
        'EkpompiKausaeriwn
        '
        Me.EkpompiKausaeriwn.AutoSize = True
        Me.EkpompiKausaeriwn.Location = New System.Drawing.Point(772, 145)
        Me.EkpompiKausaeriwn.Name = "EkpompiKausaeriwn"
        Me.EkpompiKausaeriwn.Size = New System.Drawing.Size(78, 13)
        Me.EkpompiKausaeriwn.TabIndex = 32
        Me.EkpompiKausaeriwn.Text = "Εκπομπές CO2"
        '
        'fuelcmb
        '
        Me.fuelcmb.FormattingEnabled = True
        Me.fuelcmb.Location = New System.Drawing.Point(910, 109)
        Me.fuelcmb.Name = "fuelcmb"
        Me.fuelcmb.Size = New System.Drawing.Size(180, 21)
        Me.fuelcmb.TabIndex = 31
        '
        'hmerominiataxinomisis
        '
        Me.hmerominiataxinomisis.Location = New System.Drawing.Point(1418, 82)
        Me.hmerominiataxinomisis.Name = "hmerominiataxinomisis"
        Me.hmerominiataxinomisis.ReadOnly = True
        Me.hmerominiataxinomisis.Size = New System.Drawing.Size(100, 20)
        Me.hmerominiataxinomisis.TabIndex = 30
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Location = New System.Drawing.Point(1305, 113)
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.TabIndex = 29
        '
        'plithostaxinomisis
        '
        Me.plithostaxinomisis.Location = New System.Drawing.Point(1417, 48)
        Me.plithostaxinomisis.MaxLength = 3
        Me.plithostaxinomisis.Name = "plithostaxinomisis"
        Me.plithostaxinomisis.Size = New System.Drawing.Size(100, 20)
        Me.plithostaxinomisis.TabIndex = 28
        '
        'portes
        '
        Me.portes.Location = New System.Drawing.Point(1417, 13)
        Me.portes.MaxLength = 2
        Me.portes.Name = "portes"
        Me.portes.Size = New System.Drawing.Size(100, 20)
        Me.portes.TabIndex = 27
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(1279, 51)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(118, 13)
        Me.Label14.TabIndex = 26
        Me.Label14.Text = "Πλήθος Ταξινομήσεων"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(1279, 20)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(44, 13)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "Πόρτες"
        '
        'KodikosEtairias
        '
        Me.KodikosEtairias.Location = New System.Drawing.Point(910, 176)
        Me.KodikosEtairias.Name = "KodikosEtairias"
        Me.KodikosEtairias.ReadOnly = True
        Me.KodikosEtairias.Size = New System.Drawing.Size(100, 20)
        Me.KodikosEtairias.TabIndex = 24
        Me.KodikosEtairias.Text = "2"
        '
        'ArithmosEpibaton
        '
        Me.ArithmosEpibaton.Location = New System.Drawing.Point(910, 79)
        Me.ArithmosEpibaton.MaxLength = 3
        Me.ArithmosEpibaton.Name = "ArithmosEpibaton"
        Me.ArithmosEpibaton.Size = New System.Drawing.Size(180, 20)
        Me.ArithmosEpibaton.TabIndex = 22
        '
        'Meiktobaros
        '
        Me.Meiktobaros.Location = New System.Drawing.Point(910, 48)
        Me.Meiktobaros.MaxLength = 6
        Me.Meiktobaros.Name = "Meiktobaros"
        Me.Meiktobaros.Size = New System.Drawing.Size(180, 20)
        Me.Meiktobaros.TabIndex = 21
        '
        'Kulindrismos
        '
        Me.Kulindrismos.Location = New System.Drawing.Point(910, 13)
        Me.Kulindrismos.MaxLength = 5
        Me.Kulindrismos.Name = "Kulindrismos"
        Me.Kulindrismos.Size = New System.Drawing.Size(180, 20)
        Me.Kulindrismos.TabIndex = 20
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(772, 179)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(100, 13)
        Me.Label13.TabIndex = 19
        Me.Label13.Text = "Κωδικός Εταιρείας"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(772, 113)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(97, 13)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "Κωδικός Καυσίμου"
        '
        'LabelArithmosEpibaton
        '
        Me.LabelArithmosEpibaton.AutoSize = True
        Me.LabelArithmosEpibaton.Location = New System.Drawing.Point(772, 82)
        Me.LabelArithmosEpibaton.Name = "LabelArithmosEpibaton"
        Me.LabelArithmosEpibaton.Size = New System.Drawing.Size(98, 13)
        Me.LabelArithmosEpibaton.TabIndex = 17
        Me.LabelArithmosEpibaton.Text = "Αριθμός Επιβατών"
        '
        'LabelMeiktobaros
        '
        Me.LabelMeiktobaros.AutoSize = True
        Me.LabelMeiktobaros.Location = New System.Drawing.Point(772, 51)
        Me.LabelMeiktobaros.Name = "LabelMeiktobaros"
        Me.LabelMeiktobaros.Size = New System.Drawing.Size(75, 13)
        Me.LabelMeiktobaros.TabIndex = 16
        Me.LabelMeiktobaros.Text = "Μεικτό Βάρος"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(772, 20)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Κυλινδρισμός"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(1279, 82)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(133, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Ημερομηνία Ταξινόμησης"
        '
        'rangecmb
        '
        Me.rangecmb.FormattingEnabled = True
        Me.rangecmb.Location = New System.Drawing.Point(471, 76)
        Me.rangecmb.Name = "rangecmb"
        Me.rangecmb.Size = New System.Drawing.Size(245, 21)
        Me.rangecmb.TabIndex = 13
        '
        'modelcmb
        '
        Me.modelcmb.FormattingEnabled = True
        Me.modelcmb.Location = New System.Drawing.Point(471, 42)
        Me.modelcmb.Name = "modelcmb"
        Me.modelcmb.Size = New System.Drawing.Size(245, 21)
        Me.modelcmb.TabIndex = 12
        '
        'makecmb
        '
        Me.makecmb.FormattingEnabled = True
        Me.makecmb.Location = New System.Drawing.Point(471, 12)
        Me.makecmb.Name = "makecmb"
        Me.makecmb.Size = New System.Drawing.Size(245, 21)
        Me.makecmb.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(402, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Range"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(402, 45)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(43, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Model *"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(402, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(34, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Make"
        '
        'KwdikosTypou
        '
        Me.KwdikosTypou.Location = New System.Drawing.Point(154, 114)
        Me.KwdikosTypou.Name = "KwdikosTypou"
        Me.KwdikosTypou.ReadOnly = True
        Me.KwdikosTypou.Size = New System.Drawing.Size(41, 20)
        Me.KwdikosTypou.TabIndex = 7
        Me.KwdikosTypou.Text = "999"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 117)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Κωδικός Τύπου"
        '
        'kodikosergostasiou
        '
        Me.kodikosergostasiou.Location = New System.Drawing.Point(154, 77)
        Me.kodikosergostasiou.Name = "kodikosergostasiou"
        Me.kodikosergostasiou.ReadOnly = True
        Me.kodikosergostasiou.Size = New System.Drawing.Size(41, 20)
        Me.kodikosergostasiou.TabIndex = 5
        Me.kodikosergostasiou.Text = "99999"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Κωδικός Εργοστασίου"
        '
        'KodikosOximatosCMB
        '
        Me.KodikosOximatosCMB.FormattingEnabled = True
        Me.KodikosOximatosCMB.Location = New System.Drawing.Point(154, 42)
        Me.KodikosOximatosCMB.Name = "KodikosOximatosCMB"
        Me.KodikosOximatosCMB.Size = New System.Drawing.Size(228, 21)
        Me.KodikosOximatosCMB.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Κωδικός Οχήματος"
        '
        'KodikosPerioxis
        '
        Me.KodikosPerioxis.Location = New System.Drawing.Point(154, 13)
        Me.KodikosPerioxis.Name = "KodikosPerioxis"
        Me.KodikosPerioxis.ReadOnly = True
        Me.KodikosPerioxis.Size = New System.Drawing.Size(41, 20)
        Me.KodikosPerioxis.TabIndex = 1
        Me.KodikosPerioxis.Text = "99"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Κωδικός Περιοχής"
        '
        'TenderDGV
        '
        Me.TenderDGV.AllowUserToAddRows = False
        Me.TenderDGV.AllowUserToDeleteRows = False
        Me.TenderDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TenderDGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TenderDGV.FilterAndSortEnabled = True
        Me.TenderDGV.FilterStringChangedInvokeBeforeDatasourceUpdate = True
        Me.TenderDGV.Location = New System.Drawing.Point(0, 0)
        Me.TenderDGV.MaxFilterButtonImageHeight = 23
        Me.TenderDGV.Name = "TenderDGV"
        Me.TenderDGV.ReadOnly = True
        Me.TenderDGV.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TenderDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TenderDGV.Size = New System.Drawing.Size(1577, 317)
        Me.TenderDGV.SortStringChangedInvokeBeforeDatasourceUpdate = True
        Me.TenderDGV.TabIndex = 1
        '
        'NewCarsADV
        '
        Me.NewCarsADV.AllowUserToAddRows = False
        Me.NewCarsADV.AllowUserToDeleteRows = False
        Me.NewCarsADV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.NewCarsADV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewCarsADV.FilterAndSortEnabled = True
        Me.NewCarsADV.FilterStringChangedInvokeBeforeDatasourceUpdate = True
        Me.NewCarsADV.Location = New System.Drawing.Point(0, 0)
        Me.NewCarsADV.MaxFilterButtonImageHeight = 23
        Me.NewCarsADV.Name = "NewCarsADV"
        Me.NewCarsADV.ReadOnly = True
        Me.NewCarsADV.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NewCarsADV.Size = New System.Drawing.Size(1577, 317)
        Me.NewCarsADV.SortStringChangedInvokeBeforeDatasourceUpdate = True
        Me.NewCarsADV.TabIndex = 0
        '
        'AddNewCarForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1583, 717)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LibraryStatusStrip)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AddNewCarForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AddNewCarForm"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.LibraryStatusStrip.ResumeLayout(False)
        Me.LibraryStatusStrip.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.TenderDGV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewCarsADV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LibraryStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusSQLLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ExitToolTipButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents NewCarsADV As Zuby.ADGV.AdvancedDataGridView
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents kodikosergostasiou As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents KodikosOximatosCMB As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents KodikosPerioxis As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents LabelArithmosEpibaton As System.Windows.Forms.Label
    Friend WithEvents LabelMeiktobaros As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents rangecmb As System.Windows.Forms.ComboBox
    Friend WithEvents modelcmb As System.Windows.Forms.ComboBox
    Friend WithEvents makecmb As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents KwdikosTypou As System.Windows.Forms.TextBox
    Friend WithEvents KodikosEtairias As System.Windows.Forms.TextBox
    Friend WithEvents ArithmosEpibaton As System.Windows.Forms.TextBox
    Friend WithEvents Meiktobaros As System.Windows.Forms.TextBox
    Friend WithEvents Kulindrismos As System.Windows.Forms.TextBox
    Friend WithEvents plithostaxinomisis As System.Windows.Forms.TextBox
    Friend WithEvents portes As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents ImportData As System.Windows.Forms.ToolStripButton
    Friend WithEvents hmerominiataxinomisis As System.Windows.Forms.TextBox
    Friend WithEvents fuelcmb As System.Windows.Forms.ComboBox
    Friend WithEvents TenderDGV As Zuby.ADGV.AdvancedDataGridView
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents CO2 As System.Windows.Forms.TextBox
    Friend WithEvents EkpompiKausaeriwn As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteSelectedRecords As System.Windows.Forms.ToolStripButton
End Class
