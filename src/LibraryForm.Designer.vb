<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LibraryForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LibraryForm))
        Me.LibraryToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsddMonth = New System.Windows.Forms.ToolStripDropDownButton()
        Me.LibraryStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Changes = New System.Windows.Forms.GroupBox()
        Me.CheckBoxlowcharacters = New System.Windows.Forms.CheckBox()
        Me.Labelinfo = New System.Windows.Forms.Label()
        Me.ButtonLock = New System.Windows.Forms.Button()
        Me.ApplyFiltering = New System.Windows.Forms.Button()
        Me.KodikosOximatosCMB = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rangecmb = New System.Windows.Forms.ComboBox()
        Me.modelcmb = New System.Windows.Forms.ComboBox()
        Me.makecmb = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.MainDataGridView = New System.Windows.Forms.DataGridView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportButton = New System.Windows.Forms.ToolStripButton()
        Me.ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.LibraryToolStrip.SuspendLayout()
        Me.LibraryStatusStrip.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Changes.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.MainDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LibraryToolStrip
        '
        Me.LibraryToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.LibraryToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.tsddMonth, Me.ToolStripSeparator2, Me.ExportButton})
        Me.LibraryToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.LibraryToolStrip.Name = "LibraryToolStrip"
        Me.LibraryToolStrip.Size = New System.Drawing.Size(1486, 39)
        Me.LibraryToolStrip.TabIndex = 5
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
        'tsddMonth
        '
        Me.tsddMonth.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsddMonth.Image = My.Resources.Resources.division_2062655
        Me.tsddMonth.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddMonth.Name = "tsddMonth"
        Me.tsddMonth.Size = New System.Drawing.Size(45, 36)
        Me.tsddMonth.Text = "ToolStripDropDownButton1"
        Me.tsddMonth.ToolTipText = "Έλεγχος μεταβολών ανά μήνα"
        '
        'LibraryStatusStrip
        '
        Me.LibraryStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel, Me.ProgressBar})
        Me.LibraryStatusStrip.Location = New System.Drawing.Point(0, 653)
        Me.LibraryStatusStrip.Name = "LibraryStatusStrip"
        Me.LibraryStatusStrip.Size = New System.Drawing.Size(1486, 22)
        Me.LibraryStatusStrip.TabIndex = 6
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
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 39)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Changes)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBox1)
        Me.SplitContainer1.Size = New System.Drawing.Size(1486, 614)
        Me.SplitContainer1.SplitterDistance = 163
        Me.SplitContainer1.TabIndex = 7
        '
        'Changes
        '
        Me.Changes.Controls.Add(Me.CheckBoxlowcharacters)
        Me.Changes.Controls.Add(Me.Labelinfo)
        Me.Changes.Controls.Add(Me.ButtonLock)
        Me.Changes.Controls.Add(Me.ApplyFiltering)
        Me.Changes.Controls.Add(Me.KodikosOximatosCMB)
        Me.Changes.Controls.Add(Me.Label2)
        Me.Changes.Controls.Add(Me.rangecmb)
        Me.Changes.Controls.Add(Me.modelcmb)
        Me.Changes.Controls.Add(Me.makecmb)
        Me.Changes.Controls.Add(Me.Label7)
        Me.Changes.Controls.Add(Me.Label6)
        Me.Changes.Controls.Add(Me.Label5)
        Me.Changes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Changes.Location = New System.Drawing.Point(0, 0)
        Me.Changes.Name = "Changes"
        Me.Changes.Size = New System.Drawing.Size(1486, 163)
        Me.Changes.TabIndex = 0
        Me.Changes.TabStop = False
        Me.Changes.Text = "Ενέργειες για αλλαγή στοιχείων"
        '
        'CheckBoxlowcharacters
        '
        Me.CheckBoxlowcharacters.AutoSize = True
        Me.CheckBoxlowcharacters.Location = New System.Drawing.Point(15, 105)
        Me.CheckBoxlowcharacters.Name = "CheckBoxlowcharacters"
        Me.CheckBoxlowcharacters.Size = New System.Drawing.Size(189, 17)
        Me.CheckBoxlowcharacters.TabIndex = 25
        Me.CheckBoxlowcharacters.Text = "Επιτρέπονται μικροί χαρακτήρες"
        Me.CheckBoxlowcharacters.UseVisualStyleBackColor = True
        '
        'Labelinfo
        '
        Me.Labelinfo.AutoSize = True
        Me.Labelinfo.ForeColor = System.Drawing.Color.Red
        Me.Labelinfo.Location = New System.Drawing.Point(12, 125)
        Me.Labelinfo.Name = "Labelinfo"
        Me.Labelinfo.Size = New System.Drawing.Size(37, 13)
        Me.Labelinfo.TabIndex = 24
        Me.Labelinfo.Text = "----------"
        '
        'ButtonLock
        '
        Me.ButtonLock.BackgroundImage = My.Resources.Resources.FixCharacters
        Me.ButtonLock.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonLock.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ButtonLock.ForeColor = System.Drawing.Color.Black
        Me.ButtonLock.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ButtonLock.Location = New System.Drawing.Point(906, 22)
        Me.ButtonLock.Name = "ButtonLock"
        Me.ButtonLock.Size = New System.Drawing.Size(305, 85)
        Me.ButtonLock.TabIndex = 23
        Me.ButtonLock.Text = "Κλείδωμα πίνακα για αλλαγές"
        Me.ButtonLock.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButtonLock.UseVisualStyleBackColor = True
        '
        'ApplyFiltering
        '
        Me.ApplyFiltering.BackgroundImage = My.Resources.Resources.FilterData
        Me.ApplyFiltering.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ApplyFiltering.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ApplyFiltering.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ApplyFiltering.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ApplyFiltering.Location = New System.Drawing.Point(746, 22)
        Me.ApplyFiltering.Name = "ApplyFiltering"
        Me.ApplyFiltering.Size = New System.Drawing.Size(142, 85)
        Me.ApplyFiltering.TabIndex = 22
        Me.ApplyFiltering.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ApplyFiltering.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.ApplyFiltering.UseVisualStyleBackColor = True
        '
        'KodikosOximatosCMB
        '
        Me.KodikosOximatosCMB.FormattingEnabled = True
        Me.KodikosOximatosCMB.Location = New System.Drawing.Point(157, 22)
        Me.KodikosOximatosCMB.Name = "KodikosOximatosCMB"
        Me.KodikosOximatosCMB.Size = New System.Drawing.Size(228, 21)
        Me.KodikosOximatosCMB.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Κωδικός Οχήματος"
        '
        'rangecmb
        '
        Me.rangecmb.FormattingEnabled = True
        Me.rangecmb.Location = New System.Drawing.Point(477, 86)
        Me.rangecmb.Name = "rangecmb"
        Me.rangecmb.Size = New System.Drawing.Size(245, 21)
        Me.rangecmb.TabIndex = 19
        '
        'modelcmb
        '
        Me.modelcmb.FormattingEnabled = True
        Me.modelcmb.Location = New System.Drawing.Point(477, 52)
        Me.modelcmb.Name = "modelcmb"
        Me.modelcmb.Size = New System.Drawing.Size(245, 21)
        Me.modelcmb.TabIndex = 18
        '
        'makecmb
        '
        Me.makecmb.FormattingEnabled = True
        Me.makecmb.Location = New System.Drawing.Point(477, 22)
        Me.makecmb.Name = "makecmb"
        Me.makecmb.Size = New System.Drawing.Size(245, 21)
        Me.makecmb.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(408, 90)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Range"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(408, 55)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(36, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Model"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(408, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(34, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Make"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.MainDataGridView)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1486, 447)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Library (All revs)"
        '
        'MainDataGridView
        '
        Me.MainDataGridView.AllowUserToAddRows = False
        Me.MainDataGridView.AllowUserToDeleteRows = False
        Me.MainDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MainDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainDataGridView.Location = New System.Drawing.Point(3, 16)
        Me.MainDataGridView.Name = "MainDataGridView"
        Me.MainDataGridView.ReadOnly = True
        Me.MainDataGridView.Size = New System.Drawing.Size(1480, 428)
        Me.MainDataGridView.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Black
        Me.ImageList1.Images.SetKeyName(0, "FixCharacters.png")
        Me.ImageList1.Images.SetKeyName(1, "Lock.png")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'ExportButton
        '
        Me.ExportButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExportButton.Image = My.Resources.Resources.data_analytics_3270845
        Me.ExportButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportButton.Name = "ExportButton"
        Me.ExportButton.Size = New System.Drawing.Size(36, 36)
        Me.ExportButton.Text = "ExportButton"
        Me.ExportButton.ToolTipText = "Εξαγωγή σε Αρχείο Xls"
        '
        'ProgressBar
        '
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(400, 16)
        '
        'LibraryForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1486, 675)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.LibraryStatusStrip)
        Me.Controls.Add(Me.LibraryToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LibraryForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Library Form"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.LibraryToolStrip.ResumeLayout(False)
        Me.LibraryToolStrip.PerformLayout()
        Me.LibraryStatusStrip.ResumeLayout(False)
        Me.LibraryStatusStrip.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Changes.ResumeLayout(False)
        Me.Changes.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.MainDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LibraryToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents LibraryStatusStrip As StatusStrip
    Friend WithEvents StatusLabel As ToolStripStatusLabel
    Friend WithEvents StatusSQLLabel As ToolStripStatusLabel
    Friend WithEvents tsddMonth As ToolStripDropDownButton
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Changes As GroupBox
    Friend WithEvents rangecmb As ComboBox
    Friend WithEvents modelcmb As ComboBox
    Friend WithEvents makecmb As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents KodikosOximatosCMB As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ApplyFiltering As Button
    Friend WithEvents ButtonLock As Button
    Friend WithEvents MainDataGridView As DataGridView
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents Labelinfo As Label
    Friend WithEvents CheckBoxlowcharacters As CheckBox
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ExportButton As ToolStripButton
    Friend WithEvents ProgressBar As ToolStripProgressBar
End Class
