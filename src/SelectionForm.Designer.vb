<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectionForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectionForm))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.WebSearchButton = New System.Windows.Forms.ToolStripButton()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.CheckBoxMakeCode = New System.Windows.Forms.CheckBox()
        Me.CheckBoxMinistryData = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFactoryCountryCode = New System.Windows.Forms.CheckBox()
        Me.CheckBoxFuelCode = New System.Windows.Forms.CheckBox()
        Me.SelectionDataGridView = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButtonSelect = New System.Windows.Forms.Button()
        Me.ManuallyImportLabel = New System.Windows.Forms.Label()
        Me.UserSeekDataCombo = New System.Windows.Forms.ComboBox()
        Me.CheckBoxRangeCode = New System.Windows.Forms.CheckBox()
        Me.CheckBoxModelCode = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ModelLabel = New System.Windows.Forms.Button()
        Me.ProtinomenoModelo = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainToolStrip.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.SelectionDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.WebSearchButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(415, 39)
        Me.MainToolStrip.TabIndex = 5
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
        'WebSearchButton
        '
        Me.WebSearchButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.WebSearchButton.Image = My.Resources.Resources.Globe
        Me.WebSearchButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.WebSearchButton.Name = "WebSearchButton"
        Me.WebSearchButton.Size = New System.Drawing.Size(36, 36)
        Me.WebSearchButton.Text = "Web Search"
        Me.WebSearchButton.ToolTipText = "Αριστερό κλικ - Αναζήτηση βάση επιλογής κολώνας, Δεξί κλικ αναζήτηση με τις 3 κολ" &
    "ώνες."
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxMakeCode, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxMinistryData, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxFactoryCountryCode, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxFuelCode, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectionDataGridView, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxRangeCode, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.CheckBoxModelCode, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 39)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 9
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(415, 511)
        Me.TableLayoutPanel1.TabIndex = 13
        '
        'CheckBoxMakeCode
        '
        Me.CheckBoxMakeCode.AutoSize = True
        Me.CheckBoxMakeCode.Location = New System.Drawing.Point(3, 138)
        Me.CheckBoxMakeCode.Name = "CheckBoxMakeCode"
        Me.CheckBoxMakeCode.Size = New System.Drawing.Size(231, 17)
        Me.CheckBoxMakeCode.TabIndex = 24
        Me.CheckBoxMakeCode.Text = "Η αναζήτηση έχει συμπεριλάβει το Make"
        Me.CheckBoxMakeCode.UseVisualStyleBackColor = True
        '
        'CheckBoxMinistryData
        '
        Me.CheckBoxMinistryData.AutoSize = True
        Me.CheckBoxMinistryData.Enabled = False
        Me.CheckBoxMinistryData.Location = New System.Drawing.Point(3, 63)
        Me.CheckBoxMinistryData.Name = "CheckBoxMinistryData"
        Me.CheckBoxMinistryData.Size = New System.Drawing.Size(326, 17)
        Me.CheckBoxMinistryData.TabIndex = 16
        Me.CheckBoxMinistryData.Text = "Η αναζήτηση έχει συμπεριλάβει το λεκτικό του Υπουργείου."
        Me.CheckBoxMinistryData.UseVisualStyleBackColor = True
        '
        'CheckBoxFactoryCountryCode
        '
        Me.CheckBoxFactoryCountryCode.AutoSize = True
        Me.CheckBoxFactoryCountryCode.Location = New System.Drawing.Point(3, 88)
        Me.CheckBoxFactoryCountryCode.Name = "CheckBoxFactoryCountryCode"
        Me.CheckBoxFactoryCountryCode.Size = New System.Drawing.Size(313, 17)
        Me.CheckBoxFactoryCountryCode.TabIndex = 19
        Me.CheckBoxFactoryCountryCode.Text = "Η αναζήτηση έχει συμπεριλάβει τον Κωδικό Εργοστασίου"
        Me.CheckBoxFactoryCountryCode.UseVisualStyleBackColor = True
        '
        'CheckBoxFuelCode
        '
        Me.CheckBoxFuelCode.AutoSize = True
        Me.CheckBoxFuelCode.Location = New System.Drawing.Point(3, 113)
        Me.CheckBoxFuelCode.Name = "CheckBoxFuelCode"
        Me.CheckBoxFuelCode.Size = New System.Drawing.Size(292, 17)
        Me.CheckBoxFuelCode.TabIndex = 20
        Me.CheckBoxFuelCode.Text = "Η αναζήτηση έχει συμπεριλάβει τον κωδικό καυσίμου"
        Me.CheckBoxFuelCode.UseVisualStyleBackColor = True
        '
        'SelectionDataGridView
        '
        Me.SelectionDataGridView.AllowUserToAddRows = False
        Me.SelectionDataGridView.AllowUserToDeleteRows = False
        Me.SelectionDataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectionDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.SelectionDataGridView.Location = New System.Drawing.Point(3, 273)
        Me.SelectionDataGridView.MultiSelect = False
        Me.SelectionDataGridView.Name = "SelectionDataGridView"
        Me.SelectionDataGridView.ReadOnly = True
        Me.SelectionDataGridView.Size = New System.Drawing.Size(409, 235)
        Me.SelectionDataGridView.TabIndex = 18
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.ButtonSelect)
        Me.Panel1.Controls.Add(Me.ManuallyImportLabel)
        Me.Panel1.Controls.Add(Me.UserSeekDataCombo)
        Me.Panel1.Location = New System.Drawing.Point(3, 213)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(409, 54)
        Me.Panel1.TabIndex = 21
        '
        'ButtonSelect
        '
        Me.ButtonSelect.Location = New System.Drawing.Point(298, 29)
        Me.ButtonSelect.Name = "ButtonSelect"
        Me.ButtonSelect.Size = New System.Drawing.Size(108, 21)
        Me.ButtonSelect.TabIndex = 12
        Me.ButtonSelect.Text = "Επιλογή "
        Me.ButtonSelect.UseVisualStyleBackColor = True
        '
        'ManuallyImportLabel
        '
        Me.ManuallyImportLabel.AutoSize = True
        Me.ManuallyImportLabel.Location = New System.Drawing.Point(3, 6)
        Me.ManuallyImportLabel.Name = "ManuallyImportLabel"
        Me.ManuallyImportLabel.Size = New System.Drawing.Size(110, 13)
        Me.ManuallyImportLabel.TabIndex = 11
        Me.ManuallyImportLabel.Text = "Χειροκίνητη Εύρεση "
        '
        'UserSeekDataCombo
        '
        Me.UserSeekDataCombo.FormattingEnabled = True
        Me.UserSeekDataCombo.Location = New System.Drawing.Point(0, 30)
        Me.UserSeekDataCombo.Name = "UserSeekDataCombo"
        Me.UserSeekDataCombo.Size = New System.Drawing.Size(292, 21)
        Me.UserSeekDataCombo.TabIndex = 10
        '
        'CheckBoxRangeCode
        '
        Me.CheckBoxRangeCode.AutoSize = True
        Me.CheckBoxRangeCode.Location = New System.Drawing.Point(3, 188)
        Me.CheckBoxRangeCode.Name = "CheckBoxRangeCode"
        Me.CheckBoxRangeCode.Size = New System.Drawing.Size(236, 17)
        Me.CheckBoxRangeCode.TabIndex = 23
        Me.CheckBoxRangeCode.Text = "Η αναζήτηση έχει συμπεριλάβει το Range"
        Me.CheckBoxRangeCode.UseVisualStyleBackColor = True
        '
        'CheckBoxModelCode
        '
        Me.CheckBoxModelCode.AutoSize = True
        Me.CheckBoxModelCode.Location = New System.Drawing.Point(3, 163)
        Me.CheckBoxModelCode.Name = "CheckBoxModelCode"
        Me.CheckBoxModelCode.Size = New System.Drawing.Size(233, 17)
        Me.CheckBoxModelCode.TabIndex = 22
        Me.CheckBoxModelCode.Text = "Η αναζήτηση έχει συμπεριλάβει το Model"
        Me.CheckBoxModelCode.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ModelLabel)
        Me.Panel2.Controls.Add(Me.ProtinomenoModelo)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(409, 54)
        Me.Panel2.TabIndex = 25
        '
        'ModelLabel
        '
        Me.ModelLabel.Location = New System.Drawing.Point(3, 21)
        Me.ModelLabel.Name = "ModelLabel"
        Me.ModelLabel.Size = New System.Drawing.Size(403, 30)
        Me.ModelLabel.TabIndex = 1
        Me.ModelLabel.Text = "ModelLabel"
        Me.ModelLabel.UseVisualStyleBackColor = True
        '
        'ProtinomenoModelo
        '
        Me.ProtinomenoModelo.AutoSize = True
        Me.ProtinomenoModelo.Dock = System.Windows.Forms.DockStyle.Left
        Me.ProtinomenoModelo.Location = New System.Drawing.Point(0, 0)
        Me.ProtinomenoModelo.Name = "ProtinomenoModelo"
        Me.ProtinomenoModelo.Size = New System.Drawing.Size(118, 13)
        Me.ProtinomenoModelo.TabIndex = 0
        Me.ProtinomenoModelo.Text = "Προτεινόμενο Model : "
        '
        'SelectionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(415, 550)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.MainToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(1420, 150)
        Me.Name = "SelectionForm"
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.SelectionDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents WebSearchButton As ToolStripButton
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents CheckBoxMinistryData As CheckBox
    Friend WithEvents SelectionDataGridView As DataGridView
    Friend WithEvents CheckBoxFactoryCountryCode As CheckBox
    Friend WithEvents CheckBoxFuelCode As CheckBox
    Friend WithEvents CheckBoxRangeCode As CheckBox
    Friend WithEvents CheckBoxModelCode As CheckBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ButtonSelect As Button
    Friend WithEvents ManuallyImportLabel As Label
    Friend WithEvents UserSeekDataCombo As ComboBox
    Friend WithEvents CheckBoxMakeCode As CheckBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ProtinomenoModelo As Label
    Friend WithEvents ModelLabel As Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
