<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UtilitiesForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UtilitiesForm))
        Me.ButtonCreateRules = New System.Windows.Forms.Button()
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ReadXLSConvert2CSV = New System.Windows.Forms.Button()
        Me.buttonoximatadiagonismou = New System.Windows.Forms.Button()
        Me.UploadSQLTable = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ButtonVacations = New System.Windows.Forms.Button()
        Me.ButtonSegment = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ButtonCreateRules
        '
        Me.ButtonCreateRules.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCreateRules.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonCreateRules.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ButtonCreateRules.ForeColor = System.Drawing.Color.Black
        Me.ButtonCreateRules.Location = New System.Drawing.Point(12, 12)
        Me.ButtonCreateRules.Name = "ButtonCreateRules"
        Me.ButtonCreateRules.Size = New System.Drawing.Size(146, 67)
        Me.ButtonCreateRules.TabIndex = 3
        Me.ButtonCreateRules.Text = "Εμφάνιση κανόνων"
        Me.ButtonCreateRules.UseVisualStyleBackColor = False
        '
        'ExitButton
        '
        Me.ExitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitButton.BackColor = System.Drawing.Color.Transparent
        Me.ExitButton.BackgroundImage = My.Resources.Resources.MainExit1
        Me.ExitButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ExitButton.FlatAppearance.BorderSize = 0
        Me.ExitButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExitButton.Location = New System.Drawing.Point(714, 364)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(74, 74)
        Me.ExitButton.TabIndex = 4
        Me.ExitButton.UseVisualStyleBackColor = False
        '
        'ToolTip
        '
        Me.ToolTip.AutomaticDelay = 200
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Location = New System.Drawing.Point(12, 111)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(146, 67)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Δημιουργία Reports"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'ReadXLSConvert2CSV
        '
        Me.ReadXLSConvert2CSV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReadXLSConvert2CSV.BackColor = System.Drawing.SystemColors.Control
        Me.ReadXLSConvert2CSV.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ReadXLSConvert2CSV.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ReadXLSConvert2CSV.ForeColor = System.Drawing.Color.Black
        Me.ReadXLSConvert2CSV.Location = New System.Drawing.Point(642, 211)
        Me.ReadXLSConvert2CSV.Name = "ReadXLSConvert2CSV"
        Me.ReadXLSConvert2CSV.Size = New System.Drawing.Size(146, 67)
        Me.ReadXLSConvert2CSV.TabIndex = 6
        Me.ReadXLSConvert2CSV.Text = "Load Allrev.xls to Azure Table"
        Me.ReadXLSConvert2CSV.UseVisualStyleBackColor = False
        '
        'buttonoximatadiagonismou
        '
        Me.buttonoximatadiagonismou.BackColor = System.Drawing.SystemColors.Control
        Me.buttonoximatadiagonismou.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonoximatadiagonismou.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.buttonoximatadiagonismou.ForeColor = System.Drawing.Color.Black
        Me.buttonoximatadiagonismou.Location = New System.Drawing.Point(12, 211)
        Me.buttonoximatadiagonismou.Name = "buttonoximatadiagonismou"
        Me.buttonoximatadiagonismou.Size = New System.Drawing.Size(146, 67)
        Me.buttonoximatadiagonismou.TabIndex = 7
        Me.buttonoximatadiagonismou.Text = "Εισαγωγή Οχημάτων Διαγωνισμού"
        Me.buttonoximatadiagonismou.UseVisualStyleBackColor = False
        '
        'UploadSQLTable
        '
        Me.UploadSQLTable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UploadSQLTable.BackColor = System.Drawing.SystemColors.Control
        Me.UploadSQLTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UploadSQLTable.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.UploadSQLTable.ForeColor = System.Drawing.Color.Black
        Me.UploadSQLTable.Location = New System.Drawing.Point(642, 304)
        Me.UploadSQLTable.Name = "UploadSQLTable"
        Me.UploadSQLTable.Size = New System.Drawing.Size(146, 67)
        Me.UploadSQLTable.TabIndex = 8
        Me.UploadSQLTable.Text = "BackUp Data Base"
        Me.UploadSQLTable.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.Control
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Location = New System.Drawing.Point(194, 12)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(146, 67)
        Me.Button2.TabIndex = 9
        Me.Button2.Text = "Εμφάνιση φόρμας Allrev"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.BackColor = System.Drawing.SystemColors.Control
        Me.Button3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.Black
        Me.Button3.Location = New System.Drawing.Point(642, 12)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(146, 67)
        Me.Button3.TabIndex = 10
        Me.Button3.Text = "Ιστορικό Εκδόσεων"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.SystemColors.Control
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.Button4.ForeColor = System.Drawing.Color.Black
        Me.Button4.Location = New System.Drawing.Point(194, 111)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(146, 67)
        Me.Button4.TabIndex = 11
        Me.Button4.Text = "Δημιουργία Extra Reports"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'ButtonVacations
        '
        Me.ButtonVacations.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonVacations.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonVacations.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ButtonVacations.ForeColor = System.Drawing.Color.Black
        Me.ButtonVacations.Location = New System.Drawing.Point(12, 304)
        Me.ButtonVacations.Name = "ButtonVacations"
        Me.ButtonVacations.Size = New System.Drawing.Size(146, 67)
        Me.ButtonVacations.TabIndex = 12
        Me.ButtonVacations.Text = "Διαχείριση Καταχώρηση Αργιών"
        Me.ButtonVacations.UseVisualStyleBackColor = False
        '
        'ButtonSegment
        '
        Me.ButtonSegment.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSegment.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonSegment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSegment.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ButtonSegment.ForeColor = System.Drawing.Color.Black
        Me.ButtonSegment.Location = New System.Drawing.Point(456, 12)
        Me.ButtonSegment.Name = "ButtonSegment"
        Me.ButtonSegment.Size = New System.Drawing.Size(146, 67)
        Me.ButtonSegment.TabIndex = 13
        Me.ButtonSegment.Text = "Εμφάνιση φόρμας Segmentation"
        Me.ButtonSegment.UseVisualStyleBackColor = False
        '
        'UtilitiesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.UtilitiesW
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.ButtonSegment)
        Me.Controls.Add(Me.ButtonVacations)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.UploadSQLTable)
        Me.Controls.Add(Me.buttonoximatadiagonismou)
        Me.Controls.Add(Me.ReadXLSConvert2CSV)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ExitButton)
        Me.Controls.Add(Me.ButtonCreateRules)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "UtilitiesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Utilities Form "
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonCreateRules As Button
    Private WithEvents ExitButton As Button
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents Button1 As Button
    Friend WithEvents ReadXLSConvert2CSV As Button
    Friend WithEvents buttonoximatadiagonismou As Button
    Friend WithEvents UploadSQLTable As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents ButtonVacations As Button
    Friend WithEvents ButtonSegment As Button
End Class
