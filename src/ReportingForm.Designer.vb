<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportingForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportingForm))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.LibraryStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.XlsButton = New System.Windows.Forms.Button()
        Me.CreateReportsButton = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        Me.CompareReport = New System.Windows.Forms.Button()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.ReportingDGV = New System.Windows.Forms.DataGridView()
        Me.ButtonOpenXLS = New System.Windows.Forms.Button()
        Me.Clipboardbutton = New System.Windows.Forms.Button()
        Me.ReportGraph = New System.Windows.Forms.RichTextBox()
        Me.MainToolStrip.SuspendLayout()
        Me.LibraryStatusStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.ReportingDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(1386, 39)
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
        'LibraryStatusStrip
        '
        Me.LibraryStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel})
        Me.LibraryStatusStrip.Location = New System.Drawing.Point(0, 774)
        Me.LibraryStatusStrip.Name = "LibraryStatusStrip"
        Me.LibraryStatusStrip.Size = New System.Drawing.Size(1386, 22)
        Me.LibraryStatusStrip.TabIndex = 7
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
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.SplitContainer1)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1386, 735)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 16)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1380, 716)
        Me.SplitContainer1.SplitterDistance = 233
        Me.SplitContainer1.TabIndex = 10
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.XlsButton, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CreateReportsButton, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CompareReport, 0, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 6
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 240.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(233, 716)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'XlsButton
        '
        Me.XlsButton.BackColor = System.Drawing.Color.White
        Me.XlsButton.BackgroundImage = My.Resources.Resources.excel_file_11384076
        Me.XlsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.XlsButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XlsButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.XlsButton.Location = New System.Drawing.Point(3, 363)
        Me.XlsButton.Name = "XlsButton"
        Me.XlsButton.Size = New System.Drawing.Size(227, 114)
        Me.XlsButton.TabIndex = 2
        Me.XlsButton.Text = "Παραγωγή Excel Report"
        Me.XlsButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.XlsButton.UseVisualStyleBackColor = False
        '
        'CreateReportsButton
        '
        Me.CreateReportsButton.BackColor = System.Drawing.Color.White
        Me.CreateReportsButton.BackgroundImage = My.Resources.Resources.ExportPDF
        Me.CreateReportsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.CreateReportsButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CreateReportsButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.CreateReportsButton.Location = New System.Drawing.Point(3, 243)
        Me.CreateReportsButton.Name = "CreateReportsButton"
        Me.CreateReportsButton.Size = New System.Drawing.Size(227, 114)
        Me.CreateReportsButton.TabIndex = 9
        Me.CreateReportsButton.Text = "Παραγωγή όλων των Reports"
        Me.CreateReportsButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CreateReportsButton.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.MonthCalendar1)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(227, 234)
        Me.Panel1.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 210)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 15)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 180)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 15)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Label1"
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Location = New System.Drawing.Point(9, 9)
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.TabIndex = 11
        '
        'CompareReport
        '
        Me.CompareReport.BackColor = System.Drawing.Color.White
        Me.CompareReport.BackgroundImage = My.Resources.Resources.excelgraph
        Me.CompareReport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.CompareReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CompareReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.CompareReport.Location = New System.Drawing.Point(3, 483)
        Me.CompareReport.Name = "CompareReport"
        Me.CompareReport.Size = New System.Drawing.Size(227, 114)
        Me.CompareReport.TabIndex = 10
        Me.CompareReport.Text = "Παραγωγή δεδομένων για Σύγκριση"
        Me.CompareReport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CompareReport.UseVisualStyleBackColor = False
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.ReportingDGV)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.ButtonOpenXLS)
        Me.SplitContainer2.Panel2.Controls.Add(Me.Clipboardbutton)
        Me.SplitContainer2.Panel2.Controls.Add(Me.ReportGraph)
        Me.SplitContainer2.Size = New System.Drawing.Size(1143, 716)
        Me.SplitContainer2.SplitterDistance = 495
        Me.SplitContainer2.TabIndex = 0
        '
        'ReportingDGV
        '
        Me.ReportingDGV.AllowUserToAddRows = False
        Me.ReportingDGV.AllowUserToDeleteRows = False
        Me.ReportingDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ReportingDGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportingDGV.Location = New System.Drawing.Point(0, 0)
        Me.ReportingDGV.Name = "ReportingDGV"
        Me.ReportingDGV.ReadOnly = True
        Me.ReportingDGV.Size = New System.Drawing.Size(1143, 495)
        Me.ReportingDGV.TabIndex = 1
        '
        'ButtonOpenXLS
        '
        Me.ButtonOpenXLS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOpenXLS.Location = New System.Drawing.Point(925, 151)
        Me.ButtonOpenXLS.Name = "ButtonOpenXLS"
        Me.ButtonOpenXLS.Size = New System.Drawing.Size(194, 23)
        Me.ButtonOpenXLS.TabIndex = 2
        Me.ButtonOpenXLS.Text = "Άνοιγμα με XLS"
        Me.ButtonOpenXLS.UseVisualStyleBackColor = True
        '
        'Clipboardbutton
        '
        Me.Clipboardbutton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Clipboardbutton.Location = New System.Drawing.Point(925, 180)
        Me.Clipboardbutton.Name = "Clipboardbutton"
        Me.Clipboardbutton.Size = New System.Drawing.Size(194, 23)
        Me.Clipboardbutton.TabIndex = 1
        Me.Clipboardbutton.Text = "Αντιγραφή το Clipboard"
        Me.Clipboardbutton.UseVisualStyleBackColor = True
        '
        'ReportGraph
        '
        Me.ReportGraph.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ReportGraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportGraph.Location = New System.Drawing.Point(0, 0)
        Me.ReportGraph.Name = "ReportGraph"
        Me.ReportGraph.ReadOnly = True
        Me.ReportGraph.Size = New System.Drawing.Size(1143, 217)
        Me.ReportGraph.TabIndex = 0
        Me.ReportGraph.Text = ""
        '
        'ReportingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1386, 796)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.LibraryStatusStrip)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ReportingForm"
        Me.Text = "ReportingForm"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.LibraryStatusStrip.ResumeLayout(False)
        Me.LibraryStatusStrip.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.ReportingDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents LibraryStatusStrip As StatusStrip
    Friend WithEvents StatusLabel As ToolStripStatusLabel
    Friend WithEvents StatusSQLLabel As ToolStripStatusLabel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ReportingDGV As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents MonthCalendar1 As MonthCalendar
    Friend WithEvents CreateReportsButton As Button
    Friend WithEvents XlsButton As Button
    Friend WithEvents CompareReport As Button
    Friend WithEvents ReportGraph As RichTextBox
    Friend WithEvents Clipboardbutton As Button
    Friend WithEvents ButtonOpenXLS As Button
End Class
