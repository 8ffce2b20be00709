<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IntroForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IntroForm))
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.ButtonEnter = New System.Windows.Forms.Button()
        Me.ButtonLoadMinistryData = New System.Windows.Forms.Button()
        Me.AppName = New System.Windows.Forms.Label()
        Me.VerNumber = New System.Windows.Forms.Label()
        Me.ButtonUtilities = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.memo = New System.Windows.Forms.Label()
        Me.LocalOrAzure = New System.Windows.Forms.PictureBox()
        Me.IP = New System.Windows.Forms.Label()
        CType(Me.LocalOrAzure, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExitButton
        '
        Me.ExitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitButton.BackColor = System.Drawing.Color.Transparent
        Me.ExitButton.BackgroundImage = My.Resources.Resources.MainExit
        Me.ExitButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ExitButton.FlatAppearance.BorderSize = 0
        Me.ExitButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ExitButton.ForeColor = System.Drawing.Color.White
        Me.ExitButton.Location = New System.Drawing.Point(793, 466)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(74, 74)
        Me.ExitButton.TabIndex = 0
        Me.ExitButton.UseVisualStyleBackColor = False
        '
        'ButtonEnter
        '
        Me.ButtonEnter.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonEnter.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ButtonEnter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonEnter.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ButtonEnter.ForeColor = System.Drawing.Color.Black
        Me.ButtonEnter.Location = New System.Drawing.Point(274, 466)
        Me.ButtonEnter.Name = "ButtonEnter"
        Me.ButtonEnter.Size = New System.Drawing.Size(248, 72)
        Me.ButtonEnter.TabIndex = 1
        Me.ButtonEnter.Text = "Φόρμα Συσχετίσεων"
        Me.ButtonEnter.UseVisualStyleBackColor = False
        '
        'ButtonLoadMinistryData
        '
        Me.ButtonLoadMinistryData.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonLoadMinistryData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonLoadMinistryData.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ButtonLoadMinistryData.ForeColor = System.Drawing.Color.Black
        Me.ButtonLoadMinistryData.Location = New System.Drawing.Point(9, 466)
        Me.ButtonLoadMinistryData.Name = "ButtonLoadMinistryData"
        Me.ButtonLoadMinistryData.Size = New System.Drawing.Size(248, 72)
        Me.ButtonLoadMinistryData.TabIndex = 2
        Me.ButtonLoadMinistryData.Text = "Διαχείριση Αρχείου Υπουργείου"
        Me.ButtonLoadMinistryData.UseVisualStyleBackColor = False
        '
        'AppName
        '
        Me.AppName.AutoSize = True
        Me.AppName.BackColor = System.Drawing.Color.Transparent
        Me.AppName.Font = New System.Drawing.Font("Caladea", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AppName.ForeColor = System.Drawing.Color.Black
        Me.AppName.Location = New System.Drawing.Point(12, 9)
        Me.AppName.Name = "AppName"
        Me.AppName.Size = New System.Drawing.Size(45, 43)
        Me.AppName.TabIndex = 3
        Me.AppName.Text = "--"
        '
        'VerNumber
        '
        Me.VerNumber.AutoSize = True
        Me.VerNumber.BackColor = System.Drawing.Color.Transparent
        Me.VerNumber.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.VerNumber.ForeColor = System.Drawing.Color.Black
        Me.VerNumber.Location = New System.Drawing.Point(16, 71)
        Me.VerNumber.Name = "VerNumber"
        Me.VerNumber.Size = New System.Drawing.Size(72, 22)
        Me.VerNumber.TabIndex = 4
        Me.VerNumber.Text = "Label1"
        '
        'ButtonUtilities
        '
        Me.ButtonUtilities.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonUtilities.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ButtonUtilities.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonUtilities.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ButtonUtilities.ForeColor = System.Drawing.Color.Black
        Me.ButtonUtilities.Location = New System.Drawing.Point(539, 466)
        Me.ButtonUtilities.Name = "ButtonUtilities"
        Me.ButtonUtilities.Size = New System.Drawing.Size(248, 72)
        Me.ButtonUtilities.TabIndex = 5
        Me.ButtonUtilities.Text = "Βοηθητική Φόρμα"
        Me.ButtonUtilities.UseVisualStyleBackColor = False
        '
        'ToolTip
        '
        Me.ToolTip.AutomaticDelay = 200
        '
        'memo
        '
        Me.memo.BackColor = System.Drawing.Color.Transparent
        Me.memo.Location = New System.Drawing.Point(261, 9)
        Me.memo.Name = "memo"
        Me.memo.Size = New System.Drawing.Size(606, 114)
        Me.memo.TabIndex = 6
        '
        'LocalOrAzure
        '
        Me.LocalOrAzure.BackColor = System.Drawing.Color.Transparent
        Me.LocalOrAzure.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.LocalOrAzure.Location = New System.Drawing.Point(20, 116)
        Me.LocalOrAzure.Name = "LocalOrAzure"
        Me.LocalOrAzure.Size = New System.Drawing.Size(101, 68)
        Me.LocalOrAzure.TabIndex = 7
        Me.LocalOrAzure.TabStop = False
        '
        'IP
        '
        Me.IP.AutoSize = True
        Me.IP.BackColor = System.Drawing.Color.Transparent
        Me.IP.Font = New System.Drawing.Font("Calibri", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IP.Location = New System.Drawing.Point(6, 548)
        Me.IP.Name = "IP"
        Me.IP.Size = New System.Drawing.Size(16, 13)
        Me.IP.TabIndex = 8
        Me.IP.Text = "IP"
        '
        'IntroForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.Intro_2W
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(879, 570)
        Me.Controls.Add(Me.IP)
        Me.Controls.Add(Me.LocalOrAzure)
        Me.Controls.Add(Me.memo)
        Me.Controls.Add(Me.ButtonUtilities)
        Me.Controls.Add(Me.VerNumber)
        Me.Controls.Add(Me.AppName)
        Me.Controls.Add(Me.ButtonLoadMinistryData)
        Me.Controls.Add(Me.ButtonEnter)
        Me.Controls.Add(Me.ExitButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "IntroForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Intro"
        CType(Me.LocalOrAzure, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
