<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckNewRulesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CheckNewRulesForm))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FixSpaces = New System.Windows.Forms.ToolStripButton()
        Me.CheckDGV = New System.Windows.Forms.DataGridView()
        Me.StatusStrip1.SuspendLayout()
        Me.MainToolStrip.SuspendLayout()
        CType(Me.CheckDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 391)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(564, 22)
        Me.StatusStrip1.TabIndex = 10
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
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.FixSpaces})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(564, 39)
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
        'FixSpaces
        '
        Me.FixSpaces.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FixSpaces.Image = My.Resources.Resources.FixCharacters
        Me.FixSpaces.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FixSpaces.Name = "FixSpaces"
        Me.FixSpaces.Size = New System.Drawing.Size(36, 36)
        Me.FixSpaces.Text = "ToolStripButton1"
        Me.FixSpaces.ToolTipText = "Διόρθωση Λεκτικών"
        '
        'CheckDGV
        '
        Me.CheckDGV.AllowUserToAddRows = False
        Me.CheckDGV.AllowUserToDeleteRows = False
        Me.CheckDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CheckDGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckDGV.Location = New System.Drawing.Point(0, 39)
        Me.CheckDGV.Name = "CheckDGV"
        Me.CheckDGV.ReadOnly = True
        Me.CheckDGV.Size = New System.Drawing.Size(564, 352)
        Me.CheckDGV.TabIndex = 11
        '
        'CheckNewRulesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 413)
        Me.Controls.Add(Me.CheckDGV)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MainToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "CheckNewRulesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CheckNewRulesForm"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        CType(Me.CheckDGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents StatusLabel As ToolStripStatusLabel
    Friend WithEvents StatusSQLLabel As ToolStripStatusLabel
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents CheckDGV As DataGridView
    Friend WithEvents FixSpaces As ToolStripButton
End Class
