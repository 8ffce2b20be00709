<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VacationsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VacationsForm))
        Me.LibraryStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusSQLLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ExitToolTipButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteButton = New System.Windows.Forms.ToolStripButton()
        Me.VacationsDGV = New System.Windows.Forms.DataGridView()
        Me.importdata = New System.Windows.Forms.RichTextBox()
        Me.ButtonCheckAndInsert = New System.Windows.Forms.Button()
        Me.info = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LibraryStatusStrip.SuspendLayout
        Me.MainToolStrip.SuspendLayout
        CType(Me.VacationsDGV,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'LibraryStatusStrip
        '
        Me.LibraryStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusSQLLabel})
        Me.LibraryStatusStrip.Location = New System.Drawing.Point(0, 604)
        Me.LibraryStatusStrip.Name = "LibraryStatusStrip"
        Me.LibraryStatusStrip.Size = New System.Drawing.Size(872, 22)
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
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolTipButton, Me.ToolStripSeparator1, Me.DeleteButton})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.Size = New System.Drawing.Size(872, 39)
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
        'DeleteButton
        '
        Me.DeleteButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DeleteButton.Image = My.Resources.Resources.delete_8651783
        Me.DeleteButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(36, 36)
        Me.DeleteButton.Text = "Διαγραφή Αργιών"
        '
        'VacationsDGV
        '
        Me.VacationsDGV.AllowUserToAddRows = false
        Me.VacationsDGV.AllowUserToDeleteRows = false
        Me.VacationsDGV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.VacationsDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.VacationsDGV.Location = New System.Drawing.Point(12, 42)
        Me.VacationsDGV.Name = "VacationsDGV"
        Me.VacationsDGV.ReadOnly = true
        Me.VacationsDGV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.VacationsDGV.Size = New System.Drawing.Size(439, 559)
        Me.VacationsDGV.TabIndex = 11
        '
        'importdata
        '
        Me.importdata.Location = New System.Drawing.Point(457, 207)
        Me.importdata.Name = "importdata"
        Me.importdata.Size = New System.Drawing.Size(403, 294)
        Me.importdata.TabIndex = 12
        Me.importdata.Text = ""
        '
        'ButtonCheckAndInsert
        '
        Me.ButtonCheckAndInsert.BackgroundImage = My.Resources.Resources.schedule_10277450
        Me.ButtonCheckAndInsert.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ButtonCheckAndInsert.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161,Byte))
        Me.ButtonCheckAndInsert.Location = New System.Drawing.Point(457, 507)
        Me.ButtonCheckAndInsert.Name = "ButtonCheckAndInsert"
        Me.ButtonCheckAndInsert.Size = New System.Drawing.Size(403, 94)
        Me.ButtonCheckAndInsert.TabIndex = 13
        Me.ButtonCheckAndInsert.Text = "Έλεγχος και εισαγωγή αργιών"
        Me.ButtonCheckAndInsert.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButtonCheckAndInsert.UseVisualStyleBackColor = true
        '
        'info
        '
        Me.info.BackColor = System.Drawing.Color.FromArgb(CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer), CType(CType(224,Byte),Integer))
        Me.info.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.info.Location = New System.Drawing.Point(457, 42)
        Me.info.Multiline = true
        Me.info.Name = "info"
        Me.info.Size = New System.Drawing.Size(403, 159)
        Me.info.TabIndex = 15
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = My.Resources.Resources.info_5174315
        Me.PictureBox1.Location = New System.Drawing.Point(811, 171)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(49, 30)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 16
        Me.PictureBox1.TabStop = false
        '
        'VacationsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(872, 626)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.info)
        Me.Controls.Add(Me.ButtonCheckAndInsert)
        Me.Controls.Add(Me.importdata)
        Me.Controls.Add(Me.VacationsDGV)
        Me.Controls.Add(Me.LibraryStatusStrip)
        Me.Controls.Add(Me.MainToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "VacationsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VacationsForm"
        Me.LibraryStatusStrip.ResumeLayout(false)
        Me.LibraryStatusStrip.PerformLayout
        Me.MainToolStrip.ResumeLayout(false)
        Me.MainToolStrip.PerformLayout
        CType(Me.VacationsDGV,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents LibraryStatusStrip As StatusStrip
    Friend WithEvents StatusLabel As ToolStripStatusLabel
    Friend WithEvents StatusSQLLabel As ToolStripStatusLabel
    Friend WithEvents MainToolStrip As ToolStrip
    Friend WithEvents ExitToolTipButton As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents VacationsDGV As DataGridView
    Friend WithEvents DeleteButton As ToolStripButton
    Friend WithEvents importdata As RichTextBox
    Friend WithEvents ButtonCheckAndInsert As Button
    Friend WithEvents info As TextBox
    Friend WithEvents PictureBox1 As PictureBox
End Class
