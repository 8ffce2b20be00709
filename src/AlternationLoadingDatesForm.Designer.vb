<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AlternationLoadingDatesForm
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
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.AlterDataGridView = New System.Windows.Forms.DataGridView()
        Me.OriginalDateColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NoteColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NewDateColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.NewDatePicker = New System.Windows.Forms.DateTimePicker()
        Me.SetDateButton = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.CancelDatesButton = New System.Windows.Forms.Button()
        CType(Me.AlterDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'InfoLabel
        '
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.InfoLabel.Location = New System.Drawing.Point(0, 0)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Padding = New System.Windows.Forms.Padding(6)
        Me.InfoLabel.Size = New System.Drawing.Size(584, 48)
        Me.InfoLabel.TabIndex = 0
        Me.InfoLabel.Text = "Οι παρακάτω ημερομηνίες ταξινόμησης είναι αργίες ή Σαββατοκύριακα. Επιλέξτε για κάθε μία μια εργάσιμη ημερομηνία και πατήστε 'Ορισμός'."
        '
        'AlterDataGridView
        '
        Me.AlterDataGridView.AllowUserToAddRows = False
        Me.AlterDataGridView.AllowUserToDeleteRows = False
        Me.AlterDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.AlterDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.AlterDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.OriginalDateColumn, Me.NoteColumn, Me.NewDateColumn})
        Me.AlterDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AlterDataGridView.Location = New System.Drawing.Point(0, 48)
        Me.AlterDataGridView.MultiSelect = False
        Me.AlterDataGridView.Name = "AlterDataGridView"
        Me.AlterDataGridView.ReadOnly = True
        Me.AlterDataGridView.RowHeadersVisible = False
        Me.AlterDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.AlterDataGridView.Size = New System.Drawing.Size(584, 265)
        Me.AlterDataGridView.TabIndex = 1
        '
        'OriginalDateColumn
        '
        Me.OriginalDateColumn.DefaultCellStyle.Format = "dd/MM/yyyy ddd"
        Me.OriginalDateColumn.HeaderText = "Ημερομηνία Ταξινόμησης"
        Me.OriginalDateColumn.Name = "OriginalDateColumn"
        Me.OriginalDateColumn.ValueType = GetType(Date)
        '
        'NoteColumn
        '
        Me.NoteColumn.HeaderText = "Σημείωση"
        Me.NoteColumn.Name = "NoteColumn"
        '
        'NewDateColumn
        '
        Me.NewDateColumn.DefaultCellStyle.Format = "dd/MM/yyyy ddd"
        Me.NewDateColumn.HeaderText = "Νέα Ημερομηνία"
        Me.NewDateColumn.Name = "NewDateColumn"
        Me.NewDateColumn.ValueType = GetType(Date)
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.NewDatePicker)
        Me.BottomPanel.Controls.Add(Me.SetDateButton)
        Me.BottomPanel.Controls.Add(Me.OKButton)
        Me.BottomPanel.Controls.Add(Me.CancelDatesButton)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 313)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(584, 48)
        Me.BottomPanel.TabIndex = 2
        '
        'NewDatePicker
        '
        Me.NewDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.NewDatePicker.Location = New System.Drawing.Point(12, 13)
        Me.NewDatePicker.Name = "NewDatePicker"
        Me.NewDatePicker.Size = New System.Drawing.Size(120, 20)
        Me.NewDatePicker.TabIndex = 0
        '
        'SetDateButton
        '
        Me.SetDateButton.Location = New System.Drawing.Point(140, 11)
        Me.SetDateButton.Name = "SetDateButton"
        Me.SetDateButton.Size = New System.Drawing.Size(100, 25)
        Me.SetDateButton.TabIndex = 1
        Me.SetDateButton.Text = "Ορισμός"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(366, 11)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(100, 25)
        Me.OKButton.TabIndex = 2
        Me.OKButton.Text = "Εντάξει"
        '
        'CancelDatesButton
        '
        Me.CancelDatesButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelDatesButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDatesButton.Location = New System.Drawing.Point(472, 11)
        Me.CancelDatesButton.Name = "CancelDatesButton"
        Me.CancelDatesButton.Size = New System.Drawing.Size(100, 25)
        Me.CancelDatesButton.TabIndex = 3
        Me.CancelDatesButton.Text = "Ακύρωση"
        '
        'AlternationLoadingDatesForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelDatesButton
        Me.ClientSize = New System.Drawing.Size(584, 361)
        Me.Controls.Add(Me.AlterDataGridView)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.InfoLabel)
        Me.MinimizeBox = False
        Me.Name = "AlternationLoadingDatesForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Μεταβολή ημερομηνιών ταξινόμησης"
        CType(Me.AlterDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InfoLabel As Label
    Friend WithEvents AlterDataGridView As DataGridView
    Friend WithEvents OriginalDateColumn As DataGridViewTextBoxColumn
    Friend WithEvents NoteColumn As DataGridViewTextBoxColumn
    Friend WithEvents NewDateColumn As DataGridViewTextBoxColumn
    Friend WithEvents BottomPanel As Panel
    Friend WithEvents NewDatePicker As DateTimePicker
    Friend WithEvents SetDateButton As Button
    Friend WithEvents OKButton As Button
    Friend WithEvents CancelDatesButton As Button
End Class
