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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ButtonCreateRules = New System.Windows.Forms.Button()
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ReadXLSConvert2CSV = New System.Windows.Forms.Button()
        Me.buttonoximatadiagonismou = New System.Windows.Forms.Button()
        Me.UploadSQLTable = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ButtonCreateRules
        '
        Me.ButtonCreateRules.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCreateRules.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonCreateRules.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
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
        Me.Button1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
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
        Me.ReadXLSConvert2CSV.BackColor = System.Drawing.SystemColors.Control
        Me.ReadXLSConvert2CSV.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ReadXLSConvert2CSV.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ReadXLSConvert2CSV.ForeColor = System.Drawing.Color.Black
        Me.ReadXLSConvert2CSV.Location = New System.Drawing.Point(12, 211)
        Me.ReadXLSConvert2CSV.Name = "ReadXLSConvert2CSV"
        Me.ReadXLSConvert2CSV.Size = New System.Drawing.Size(146, 67)
        Me.ReadXLSConvert2CSV.TabIndex = 6
        Me.ReadXLSConvert2CSV.Text = "Read Xls Convert to CSV"
        Me.ReadXLSConvert2CSV.UseVisualStyleBackColor = False
        '
        'buttonoximatadiagonismou
        '
        Me.buttonoximatadiagonismou.BackColor = System.Drawing.SystemColors.Control
        Me.buttonoximatadiagonismou.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonoximatadiagonismou.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.buttonoximatadiagonismou.ForeColor = System.Drawing.Color.Black
        Me.buttonoximatadiagonismou.Location = New System.Drawing.Point(12, 304)
        Me.buttonoximatadiagonismou.Name = "buttonoximatadiagonismou"
        Me.buttonoximatadiagonismou.Size = New System.Drawing.Size(146, 67)
        Me.buttonoximatadiagonismou.TabIndex = 7
        Me.buttonoximatadiagonismou.Text = "Εισαγωγή Οχημάτων Διαγωνισμού"
        Me.buttonoximatadiagonismou.UseVisualStyleBackColor = False
        '
        'UploadSQLTable
        '
        Me.UploadSQLTable.BackColor = System.Drawing.SystemColors.Control
        Me.UploadSQLTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UploadSQLTable.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.UploadSQLTable.ForeColor = System.Drawing.Color.Black
        Me.UploadSQLTable.Location = New System.Drawing.Point(199, 12)
        Me.UploadSQLTable.Name = "UploadSQLTable"
        Me.UploadSQLTable.Size = New System.Drawing.Size(146, 67)
        Me.UploadSQLTable.TabIndex = 8
        Me.UploadSQLTable.Text = "Αποστολή Βάσης Δεδομένων"
        Me.UploadSQLTable.UseVisualStyleBackColor = False
        '
        'UtilitiesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.UtilitiesW
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.UploadSQLTable)
        Me.Controls.Add(Me.buttonoximatadiagonismou)
        Me.Controls.Add(Me.ReadXLSConvert2CSV)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ExitButton)
        Me.Controls.Add(Me.ButtonCreateRules)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "UtilitiesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Utilities Form "
        Me.ResumeLayout(False)

    End Sub

End Class
