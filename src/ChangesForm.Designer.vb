<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChangesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChangesForm))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportToxls = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ChangesDGV = New Zuby.ADGV.AdvancedDataGridView()
        Me.MainToolStrip.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.ChangesDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.ExportToxls})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(800, 39)
        Me.MainToolStrip.TabIndex = 8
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
        'ExportToxls
        '
        Me.ExportToxls.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExportToxls.Image = My.Resources.Resources.data_analytics_3270845
        Me.ExportToxls.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExportToxls.Name = "ExportToxls"
        Me.ExportToxls.Size = New System.Drawing.Size(36, 36)
        Me.ExportToxls.Text = "ToolStripButton1"
        Me.ExportToxls.ToolTipText = "Εξαγωγή του πίνακα σε φόρμα XLS"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 428)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(800, 22)
        Me.StatusStrip1.TabIndex = 9
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ChangesDGV)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(800, 389)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        '
        'ChangesDGV
        '
        Me.ChangesDGV.AllowUserToAddRows = False
        Me.ChangesDGV.AllowUserToDeleteRows = False
        Me.ChangesDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ChangesDGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChangesDGV.FilterAndSortEnabled = True
        Me.ChangesDGV.FilterStringChangedInvokeBeforeDatasourceUpdate = True
        Me.ChangesDGV.Location = New System.Drawing.Point(3, 16)
        Me.ChangesDGV.MaxFilterButtonImageHeight = 23
        Me.ChangesDGV.Name = "ChangesDGV"
        Me.ChangesDGV.ReadOnly = True
        Me.ChangesDGV.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChangesDGV.Size = New System.Drawing.Size(794, 370)
        Me.ChangesDGV.SortStringChangedInvokeBeforeDatasourceUpdate = True
        Me.ChangesDGV.TabIndex = 0
        '
        'ChangesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ChangesForm"
        Me.Text = "ChangesForm"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.ChangesDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ChangesDGV As Zuby.ADGV.AdvancedDataGridView
    Friend WithEvents ExportToxls As ToolStripButton
End Class
