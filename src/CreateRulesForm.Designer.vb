<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateRulesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateRulesForm))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RuleDisposeButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckRulesButton = New System.Windows.Forms.ToolStripButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.TranslateRule = New System.Windows.Forms.RichTextBox()
        Me.ImportRules = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.AdditionTextForRange = New System.Windows.Forms.TextBox()
        Me.CMBCarRulesAdditionsCharactersCodesRange = New System.Windows.Forms.ComboBox()
        Me.CheckBoxForRange = New System.Windows.Forms.CheckBox()
        Me.AdditionTextForModel = New System.Windows.Forms.TextBox()
        Me.CMBCarRulesAdditionsCharactersCodesModel = New System.Windows.Forms.ComboBox()
        Me.CheckBoxForModel = New System.Windows.Forms.CheckBox()
        Me.AdditionTextForMake = New System.Windows.Forms.TextBox()
        Me.CMBCarRulesAdditionsCharactersCodesMake = New System.Windows.Forms.ComboBox()
        Me.CheckBoxForMake = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.FinalLabelRange = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.FinalLabelModel = New System.Windows.Forms.Label()
        Me.FinalLabelMake = New System.Windows.Forms.Label()
        Me.FinalLabelType = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CheckBoxUseOfB = New System.Windows.Forms.CheckBox()
        Me.CriteriaBTextBoxResults = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbCriteriaMatchB = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbCriteriaB = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CriteriaATextBoxResults = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbCriteriaMatchA = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbCriteriaA = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.InitLabelModel = New System.Windows.Forms.Label()
        Me.InitLabelMake = New System.Windows.Forms.Label()
        Me.InitLabelType = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DGVrules = New System.Windows.Forms.DataGridView()
        Me.MyToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.DGVrules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 707)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1736, 22)
        Me.StatusStrip1.TabIndex = 8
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
        'MainToolStrip
        '
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.RuleDisposeButton, Me.ToolStripSeparator2, Me.CheckRulesButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(1736, 39)
        Me.MainToolStrip.TabIndex = 7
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
        'RuleDisposeButton
        '
        Me.RuleDisposeButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RuleDisposeButton.Image = My.Resources.Resources.DisposeRule
        Me.RuleDisposeButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RuleDisposeButton.Name = "RuleDisposeButton"
        Me.RuleDisposeButton.Size = New System.Drawing.Size(36, 36)
        Me.RuleDisposeButton.Text = "Αναίρεση κανόνα"
        Me.RuleDisposeButton.ToolTipText = "Αναίρεση κανόνα"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'CheckRulesButton
        '
        Me.CheckRulesButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CheckRulesButton.Image = My.Resources.Resources.CheckRules
        Me.CheckRulesButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CheckRulesButton.Name = "CheckRulesButton"
        Me.CheckRulesButton.Size = New System.Drawing.Size(36, 36)
        Me.CheckRulesButton.Text = "CheckRules"
        Me.CheckRulesButton.ToolTipText = "Έλεγχος κανόνων"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SplitContainer1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1736, 668)
        Me.GroupBox1.TabIndex = 9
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
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox8)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.DGVrules)
        Me.SplitContainer1.Size = New System.Drawing.Size(1730, 649)
        Me.SplitContainer1.SplitterDistance = 448
        Me.SplitContainer1.TabIndex = 0
        '
        'GroupBox8
        '
        Me.GroupBox8.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox8.Controls.Add(Me.TranslateRule)
        Me.GroupBox8.Controls.Add(Me.ImportRules)
        Me.GroupBox8.Location = New System.Drawing.Point(9, 326)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(1718, 119)
        Me.GroupBox8.TabIndex = 18
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Επιβεβαίωση και καταχώρηση στοιχείων."
        '
        'TranslateRule
        '
        Me.TranslateRule.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TranslateRule.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TranslateRule.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.TranslateRule.Location = New System.Drawing.Point(6, 58)
        Me.TranslateRule.Name = "TranslateRule"
        Me.TranslateRule.ReadOnly = True
        Me.TranslateRule.Size = New System.Drawing.Size(1706, 55)
        Me.TranslateRule.TabIndex = 1
        Me.TranslateRule.Text = ""
        '
        'ImportRules
        '
        Me.ImportRules.Location = New System.Drawing.Point(6, 19)
        Me.ImportRules.Name = "ImportRules"
        Me.ImportRules.Size = New System.Drawing.Size(233, 33)
        Me.ImportRules.TabIndex = 0
        Me.ImportRules.Text = "Καταχώρηση Κανόνα"
        Me.ImportRules.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.GroupBox7)
        Me.GroupBox2.Controls.Add(Me.GroupBox6)
        Me.GroupBox2.Controls.Add(Me.GroupBox5)
        Me.GroupBox2.Controls.Add(Me.GroupBox4)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1718, 317)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.AdditionTextForRange)
        Me.GroupBox7.Controls.Add(Me.CMBCarRulesAdditionsCharactersCodesRange)
        Me.GroupBox7.Controls.Add(Me.CheckBoxForRange)
        Me.GroupBox7.Controls.Add(Me.AdditionTextForModel)
        Me.GroupBox7.Controls.Add(Me.CMBCarRulesAdditionsCharactersCodesModel)
        Me.GroupBox7.Controls.Add(Me.CheckBoxForModel)
        Me.GroupBox7.Controls.Add(Me.AdditionTextForMake)
        Me.GroupBox7.Controls.Add(Me.CMBCarRulesAdditionsCharactersCodesMake)
        Me.GroupBox7.Controls.Add(Me.CheckBoxForMake)
        Me.GroupBox7.Location = New System.Drawing.Point(1173, 19)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(273, 289)
        Me.GroupBox7.TabIndex = 9
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Προσθήκες συμπληρωματικών λέξεων"
        '
        'AdditionTextForRange
        '
        Me.AdditionTextForRange.Location = New System.Drawing.Point(6, 247)
        Me.AdditionTextForRange.Name = "AdditionTextForRange"
        Me.AdditionTextForRange.Size = New System.Drawing.Size(254, 20)
        Me.AdditionTextForRange.TabIndex = 8
        '
        'CMBCarRulesAdditionsCharactersCodesRange
        '
        Me.CMBCarRulesAdditionsCharactersCodesRange.FormattingEnabled = True
        Me.CMBCarRulesAdditionsCharactersCodesRange.Location = New System.Drawing.Point(139, 212)
        Me.CMBCarRulesAdditionsCharactersCodesRange.Name = "CMBCarRulesAdditionsCharactersCodesRange"
        Me.CMBCarRulesAdditionsCharactersCodesRange.Size = New System.Drawing.Size(121, 21)
        Me.CMBCarRulesAdditionsCharactersCodesRange.TabIndex = 7
        '
        'CheckBoxForRange
        '
        Me.CheckBoxForRange.AutoSize = True
        Me.CheckBoxForRange.Location = New System.Drawing.Point(6, 212)
        Me.CheckBoxForRange.Name = "CheckBoxForRange"
        Me.CheckBoxForRange.Size = New System.Drawing.Size(132, 17)
        Me.CheckBoxForRange.TabIndex = 6
        Me.CheckBoxForRange.Text = "Προσθήκη στο Range"
        Me.CheckBoxForRange.UseVisualStyleBackColor = True
        '
        'AdditionTextForModel
        '
        Me.AdditionTextForModel.Location = New System.Drawing.Point(6, 179)
        Me.AdditionTextForModel.Name = "AdditionTextForModel"
        Me.AdditionTextForModel.Size = New System.Drawing.Size(254, 20)
        Me.AdditionTextForModel.TabIndex = 5
        '
        'CMBCarRulesAdditionsCharactersCodesModel
        '
        Me.CMBCarRulesAdditionsCharactersCodesModel.FormattingEnabled = True
        Me.CMBCarRulesAdditionsCharactersCodesModel.Location = New System.Drawing.Point(139, 144)
        Me.CMBCarRulesAdditionsCharactersCodesModel.Name = "CMBCarRulesAdditionsCharactersCodesModel"
        Me.CMBCarRulesAdditionsCharactersCodesModel.Size = New System.Drawing.Size(121, 21)
        Me.CMBCarRulesAdditionsCharactersCodesModel.TabIndex = 4
        '
        'CheckBoxForModel
        '
        Me.CheckBoxForModel.AutoSize = True
        Me.CheckBoxForModel.Location = New System.Drawing.Point(6, 144)
        Me.CheckBoxForModel.Name = "CheckBoxForModel"
        Me.CheckBoxForModel.Size = New System.Drawing.Size(129, 17)
        Me.CheckBoxForModel.TabIndex = 3
        Me.CheckBoxForModel.Text = "Προσθήκη στο Model"
        Me.CheckBoxForModel.UseVisualStyleBackColor = True
        '
        'AdditionTextForMake
        '
        Me.AdditionTextForMake.Location = New System.Drawing.Point(6, 106)
        Me.AdditionTextForMake.Name = "AdditionTextForMake"
        Me.AdditionTextForMake.Size = New System.Drawing.Size(254, 20)
        Me.AdditionTextForMake.TabIndex = 2
        '
        'CMBCarRulesAdditionsCharactersCodesMake
        '
        Me.CMBCarRulesAdditionsCharactersCodesMake.FormattingEnabled = True
        Me.CMBCarRulesAdditionsCharactersCodesMake.Location = New System.Drawing.Point(139, 71)
        Me.CMBCarRulesAdditionsCharactersCodesMake.Name = "CMBCarRulesAdditionsCharactersCodesMake"
        Me.CMBCarRulesAdditionsCharactersCodesMake.Size = New System.Drawing.Size(121, 21)
        Me.CMBCarRulesAdditionsCharactersCodesMake.TabIndex = 1
        '
        'CheckBoxForMake
        '
        Me.CheckBoxForMake.AutoSize = True
        Me.CheckBoxForMake.Location = New System.Drawing.Point(6, 71)
        Me.CheckBoxForMake.Name = "CheckBoxForMake"
        Me.CheckBoxForMake.Size = New System.Drawing.Size(127, 17)
        Me.CheckBoxForMake.TabIndex = 0
        Me.CheckBoxForMake.Text = "Προσθήκη στο Make"
        Me.CheckBoxForMake.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox6.Controls.Add(Me.PictureBox1)
        Me.GroupBox6.Controls.Add(Me.FinalLabelRange)
        Me.GroupBox6.Controls.Add(Me.Label17)
        Me.GroupBox6.Controls.Add(Me.FinalLabelModel)
        Me.GroupBox6.Controls.Add(Me.FinalLabelMake)
        Me.GroupBox6.Controls.Add(Me.FinalLabelType)
        Me.GroupBox6.Controls.Add(Me.Label13)
        Me.GroupBox6.Controls.Add(Me.Label14)
        Me.GroupBox6.Controls.Add(Me.Label15)
        Me.GroupBox6.Location = New System.Drawing.Point(1452, 19)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(260, 289)
        Me.GroupBox6.TabIndex = 8
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Τελικές τιμές στο σύστημα συσχετίσεων"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = My.Resources.Resources.Alert_1
        Me.PictureBox1.Location = New System.Drawing.Point(179, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(75, 69)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'FinalLabelRange
        '
        Me.FinalLabelRange.AutoSize = True
        Me.FinalLabelRange.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FinalLabelRange.Location = New System.Drawing.Point(19, 254)
        Me.FinalLabelRange.Name = "FinalLabelRange"
        Me.FinalLabelRange.Size = New System.Drawing.Size(15, 13)
        Me.FinalLabelRange.TabIndex = 7
        Me.FinalLabelRange.Text = "--"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 214)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(97, 13)
        Me.Label17.TabIndex = 6
        Me.Label17.Text = "Τελική Τιμή Range"
        '
        'FinalLabelModel
        '
        Me.FinalLabelModel.AutoSize = True
        Me.FinalLabelModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FinalLabelModel.Location = New System.Drawing.Point(19, 182)
        Me.FinalLabelModel.Name = "FinalLabelModel"
        Me.FinalLabelModel.Size = New System.Drawing.Size(15, 13)
        Me.FinalLabelModel.TabIndex = 5
        Me.FinalLabelModel.Text = "--"
        '
        'FinalLabelMake
        '
        Me.FinalLabelMake.AutoSize = True
        Me.FinalLabelMake.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FinalLabelMake.Location = New System.Drawing.Point(19, 112)
        Me.FinalLabelMake.Name = "FinalLabelMake"
        Me.FinalLabelMake.Size = New System.Drawing.Size(15, 13)
        Me.FinalLabelMake.TabIndex = 4
        Me.FinalLabelMake.Text = "--"
        '
        'FinalLabelType
        '
        Me.FinalLabelType.AutoSize = True
        Me.FinalLabelType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FinalLabelType.Location = New System.Drawing.Point(19, 53)
        Me.FinalLabelType.Name = "FinalLabelType"
        Me.FinalLabelType.Size = New System.Drawing.Size(15, 13)
        Me.FinalLabelType.TabIndex = 1
        Me.FinalLabelType.Text = "--"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 142)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(94, 13)
        Me.Label13.TabIndex = 3
        Me.Label13.Text = "Τελική Τιμή Model"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 79)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(92, 13)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Τελική Τιμή Make"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 25)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(158, 13)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Τελική Τιμή Κωδικού Οχήματος"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CheckBoxUseOfB)
        Me.GroupBox5.Controls.Add(Me.CriteriaBTextBoxResults)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.cmbCriteriaMatchB)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.cmbCriteriaB)
        Me.GroupBox5.Location = New System.Drawing.Point(709, 19)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(458, 289)
        Me.GroupBox5.TabIndex = 7
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Επιλογή κριτηρίων B"
        '
        'CheckBoxUseOfB
        '
        Me.CheckBoxUseOfB.AutoSize = True
        Me.CheckBoxUseOfB.Checked = True
        Me.CheckBoxUseOfB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxUseOfB.Location = New System.Drawing.Point(267, 19)
        Me.CheckBoxUseOfB.Name = "CheckBoxUseOfB"
        Me.CheckBoxUseOfB.Size = New System.Drawing.Size(185, 17)
        Me.CheckBoxUseOfB.TabIndex = 7
        Me.CheckBoxUseOfB.Text = "Μη αναγκαία χρήση Β συνθήκης"
        Me.CheckBoxUseOfB.UseVisualStyleBackColor = True
        '
        'CriteriaBTextBoxResults
        '
        Me.CriteriaBTextBoxResults.Location = New System.Drawing.Point(6, 175)
        Me.CriteriaBTextBoxResults.Name = "CriteriaBTextBoxResults"
        Me.CriteriaBTextBoxResults.ReadOnly = True
        Me.CriteriaBTextBoxResults.Size = New System.Drawing.Size(221, 20)
        Me.CriteriaBTextBoxResults.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 142)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(120, 13)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Αποτέλεσμα συνθήκης"
        '
        'cmbCriteriaMatchB
        '
        Me.cmbCriteriaMatchB.FormattingEnabled = True
        Me.cmbCriteriaMatchB.Location = New System.Drawing.Point(6, 104)
        Me.cmbCriteriaMatchB.Name = "cmbCriteriaMatchB"
        Me.cmbCriteriaMatchB.Size = New System.Drawing.Size(446, 21)
        Me.cmbCriteriaMatchB.TabIndex = 4
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 79)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(102, 13)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Ταύτηση συνθήκης"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 25)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(96, 13)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Επιλογή συνθήκης"
        '
        'cmbCriteriaB
        '
        Me.cmbCriteriaB.FormattingEnabled = True
        Me.cmbCriteriaB.Location = New System.Drawing.Point(6, 50)
        Me.cmbCriteriaB.Name = "cmbCriteriaB"
        Me.cmbCriteriaB.Size = New System.Drawing.Size(446, 21)
        Me.cmbCriteriaB.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CriteriaATextBoxResults)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.cmbCriteriaMatchA)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.cmbCriteriaA)
        Me.GroupBox4.Location = New System.Drawing.Point(245, 19)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(458, 289)
        Me.GroupBox4.TabIndex = 6
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Επιλογή κριτηρίων Α"
        '
        'CriteriaATextBoxResults
        '
        Me.CriteriaATextBoxResults.Location = New System.Drawing.Point(6, 175)
        Me.CriteriaATextBoxResults.Name = "CriteriaATextBoxResults"
        Me.CriteriaATextBoxResults.ReadOnly = True
        Me.CriteriaATextBoxResults.Size = New System.Drawing.Size(221, 20)
        Me.CriteriaATextBoxResults.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 142)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(120, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Αποτέλεσμα συνθήκης"
        '
        'cmbCriteriaMatchA
        '
        Me.cmbCriteriaMatchA.FormattingEnabled = True
        Me.cmbCriteriaMatchA.Location = New System.Drawing.Point(6, 104)
        Me.cmbCriteriaMatchA.Name = "cmbCriteriaMatchA"
        Me.cmbCriteriaMatchA.Size = New System.Drawing.Size(446, 21)
        Me.cmbCriteriaMatchA.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(102, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Ταύτηση συνθήκης"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Επιλογή συνθήκης"
        '
        'cmbCriteriaA
        '
        Me.cmbCriteriaA.FormattingEnabled = True
        Me.cmbCriteriaA.Location = New System.Drawing.Point(6, 50)
        Me.cmbCriteriaA.Name = "cmbCriteriaA"
        Me.cmbCriteriaA.Size = New System.Drawing.Size(446, 21)
        Me.cmbCriteriaA.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.InitLabelModel)
        Me.GroupBox3.Controls.Add(Me.InitLabelMake)
        Me.GroupBox3.Controls.Add(Me.InitLabelType)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(233, 289)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Αρχικές τιμές Υπουργείου."
        '
        'InitLabelModel
        '
        Me.InitLabelModel.AutoSize = True
        Me.InitLabelModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.InitLabelModel.Location = New System.Drawing.Point(19, 182)
        Me.InitLabelModel.Name = "InitLabelModel"
        Me.InitLabelModel.Size = New System.Drawing.Size(15, 13)
        Me.InitLabelModel.TabIndex = 5
        Me.InitLabelModel.Text = "--"
        '
        'InitLabelMake
        '
        Me.InitLabelMake.AutoSize = True
        Me.InitLabelMake.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.InitLabelMake.Location = New System.Drawing.Point(19, 112)
        Me.InitLabelMake.Name = "InitLabelMake"
        Me.InitLabelMake.Size = New System.Drawing.Size(15, 13)
        Me.InitLabelMake.TabIndex = 4
        Me.InitLabelMake.Text = "--"
        '
        'InitLabelType
        '
        Me.InitLabelType.AutoSize = True
        Me.InitLabelType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.InitLabelType.Location = New System.Drawing.Point(19, 53)
        Me.InitLabelType.Name = "InitLabelType"
        Me.InitLabelType.Size = New System.Drawing.Size(15, 13)
        Me.InitLabelType.TabIndex = 1
        Me.InitLabelType.Text = "--"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 142)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Αρχική Τιμή Model"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Αρχική Τιμή Make"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Αρχική Τιμή Κωδικού Οχήματος"
        '
        'DGVrules
        '
        Me.DGVrules.AllowUserToAddRows = False
        Me.DGVrules.AllowUserToDeleteRows = False
        Me.DGVrules.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVrules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVrules.Location = New System.Drawing.Point(0, 0)
        Me.DGVrules.MultiSelect = False
        Me.DGVrules.Name = "DGVrules"
        Me.DGVrules.ReadOnly = True
        Me.DGVrules.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVrules.Size = New System.Drawing.Size(1730, 197)
        Me.DGVrules.TabIndex = 0
        '
        'CreateRulesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1736, 729)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "CreateRulesForm"
        Me.Text = "Create Rules Form"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.DGVrules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents StatusLabel As ToolStripStatusLabel
    Friend WithEvents StatusSQLLabel As ToolStripStatusLabel
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents InitLabelModel As Label
    Friend WithEvents InitLabelMake As Label
    Friend WithEvents InitLabelType As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents CriteriaATextBoxResults As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents cmbCriteriaMatchA As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents cmbCriteriaA As ComboBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents CheckBoxUseOfB As CheckBox
    Friend WithEvents CriteriaBTextBoxResults As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents cmbCriteriaMatchB As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents cmbCriteriaB As ComboBox
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents FinalLabelRange As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents FinalLabelModel As Label
    Friend WithEvents FinalLabelMake As Label
    Friend WithEvents FinalLabelType As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents AdditionTextForMake As TextBox
    Friend WithEvents CMBCarRulesAdditionsCharactersCodesMake As ComboBox
    Friend WithEvents CheckBoxForMake As CheckBox
    Friend WithEvents AdditionTextForRange As TextBox
    Friend WithEvents CMBCarRulesAdditionsCharactersCodesRange As ComboBox
    Friend WithEvents CheckBoxForRange As CheckBox
    Friend WithEvents AdditionTextForModel As TextBox
    Friend WithEvents CMBCarRulesAdditionsCharactersCodesModel As ComboBox
    Friend WithEvents CheckBoxForModel As CheckBox
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents ImportRules As Button
    Friend WithEvents TranslateRule As RichTextBox
    Friend WithEvents RuleDisposeButton As ToolStripButton
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents MyToolTip As ToolTip
    Friend WithEvents DGVrules As DataGridView
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents CheckRulesButton As ToolStripButton
End Class
