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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LibraryForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.MainDataGridView = New Zuby.ADGV.AdvancedDataGridView()
        Me.LibraryToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsddMonth = New System.Windows.Forms.ToolStripDropDownButton()
        Me.LibraryStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GroupBox1.SuspendLayout()
        CType(Me.MainDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LibraryToolStrip.SuspendLayout()
        Me.LibraryStatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.MainDataGridView)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 42)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1372, 383)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Library (All revs)"
        '
        'MainDataGridView
        '
        Me.MainDataGridView.AllowUserToAddRows = False
        Me.MainDataGridView.AllowUserToDeleteRows = False
        Me.MainDataGridView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.MainDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.MainDataGridView.FilterAndSortEnabled = True
        Me.MainDataGridView.FilterStringChangedInvokeBeforeDatasourceUpdate = True
        Me.MainDataGridView.Location = New System.Drawing.Point(6, 19)
        Me.MainDataGridView.MaxFilterButtonImageHeight = 23
        Me.MainDataGridView.Name = "MainDataGridView"
        Me.MainDataGridView.ReadOnly = True
        Me.MainDataGridView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MainDataGridView.Size = New System.Drawing.Size(1360, 358)
        Me.MainDataGridView.SortStringChangedInvokeBeforeDatasourceUpdate = True
        Me.MainDataGridView.TabIndex = 1
        '
        'LibraryToolStrip
        '
        Me.LibraryToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.LibraryToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.tsddMonth})
        Me.LibraryToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.LibraryToolStrip.Name = "LibraryToolStrip"
        Me.LibraryToolStrip.Size = New System.Drawing.Size(1396, 39)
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
        Me.tsddMonth.Image = CType(resources.GetObject("tsddMonth.Image"), System.Drawing.Image)
        Me.tsddMonth.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddMonth.Name = "tsddMonth"
        Me.tsddMonth.Size = New System.Drawing.Size(45, 36)
        Me.tsddMonth.Text = "ToolStripDropDownButton1"
        '
        'LibraryStatusStrip
        '
        Me.LibraryStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel})
        Me.LibraryStatusStrip.Location = New System.Drawing.Point(0, 428)
        Me.LibraryStatusStrip.Name = "LibraryStatusStrip"
        Me.LibraryStatusStrip.Size = New System.Drawing.Size(1396, 22)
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
        'LibraryForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1396, 450)
        Me.Controls.Add(Me.LibraryStatusStrip)
        Me.Controls.Add(Me.LibraryToolStrip)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LibraryForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Library Form"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.MainDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LibraryToolStrip.ResumeLayout(False)
        Me.LibraryToolStrip.PerformLayout()
        Me.LibraryStatusStrip.ResumeLayout(False)
        Me.LibraryStatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
