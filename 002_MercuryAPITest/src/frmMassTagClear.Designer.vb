<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMassTagClear
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMassTagClear))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ReaderSerialLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ChipIdLabel = New System.Windows.Forms.Label()
        Me.ReaderStatusLabel = New System.Windows.Forms.Label()
        Me.StatusMessageLabel = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.FirmwareVersionLabel = New System.Windows.Forms.Label()
        Me.MassClearButton = New System.Windows.Forms.Button()
        Me.RescanPortsButton = New System.Windows.Forms.Button()
        Me.PortLabel = New System.Windows.Forms.Label()
        Me.TxPowerUpDown = New System.Windows.Forms.NumericUpDown()
        Me.PortComboBox = New System.Windows.Forms.ComboBox()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.TagListView = New System.Windows.Forms.ListView()
        Me.TagTidColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.NewEpcColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.StatusColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CountTitleLabel = New System.Windows.Forms.Label()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.UniqueEpcCheckBox = New System.Windows.Forms.CheckBox()
        Me.RowNumberColumn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        CType(Me.TxPowerUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(407, 27)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(25, 13)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "SN:"
        '
        'ReaderSerialLabel
        '
        Me.ReaderSerialLabel.AutoSize = True
        Me.ReaderSerialLabel.BackColor = System.Drawing.Color.Transparent
        Me.ReaderSerialLabel.Location = New System.Drawing.Point(437, 27)
        Me.ReaderSerialLabel.Name = "lblReaderSN"
        Me.ReaderSerialLabel.Size = New System.Drawing.Size(10, 13)
        Me.ReaderSerialLabel.TabIndex = 112
        Me.ReaderSerialLabel.Text = "-"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(410, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 13)
        Me.Label2.TabIndex = 105
        Me.Label2.Text = "ID:"
        '
        'ChipIdLabel
        '
        Me.ChipIdLabel.AutoSize = True
        Me.ChipIdLabel.BackColor = System.Drawing.Color.Transparent
        Me.ChipIdLabel.Location = New System.Drawing.Point(437, 8)
        Me.ChipIdLabel.Name = "lblChipId"
        Me.ChipIdLabel.Size = New System.Drawing.Size(10, 13)
        Me.ChipIdLabel.TabIndex = 106
        Me.ChipIdLabel.Text = "-"
        '
        'ReaderStatusLabel
        '
        Me.ReaderStatusLabel.AutoSize = True
        Me.ReaderStatusLabel.Location = New System.Drawing.Point(131, 39)
        Me.ReaderStatusLabel.Name = "lblReaderStatus"
        Me.ReaderStatusLabel.Size = New System.Drawing.Size(55, 13)
        Me.ReaderStatusLabel.TabIndex = 102
        Me.ReaderStatusLabel.Text = "Reader ->"
        '
        'StatusMessageLabel
        '
        Me.StatusMessageLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusMessageLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusMessageLabel.Location = New System.Drawing.Point(179, 599)
        Me.StatusMessageLabel.Name = "lblStatus"
        Me.StatusMessageLabel.Size = New System.Drawing.Size(658, 43)
        Me.StatusMessageLabel.TabIndex = 100
        Me.StatusMessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(404, 47)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(27, 13)
        Me.Label7.TabIndex = 97
        Me.Label7.Text = "Ver:"
        '
        'FirmwareVersionLabel
        '
        Me.FirmwareVersionLabel.AutoSize = True
        Me.FirmwareVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.FirmwareVersionLabel.Location = New System.Drawing.Point(437, 47)
        Me.FirmwareVersionLabel.Name = "lblFWVersion"
        Me.FirmwareVersionLabel.Size = New System.Drawing.Size(10, 13)
        Me.FirmwareVersionLabel.TabIndex = 98
        Me.FirmwareVersionLabel.Text = "-"
        '
        'MassClearButton
        '
        Me.MassClearButton.Enabled = False
        Me.MassClearButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MassClearButton.Location = New System.Drawing.Point(12, 100)
        Me.MassClearButton.Name = "btnMassClear"
        Me.MassClearButton.Size = New System.Drawing.Size(157, 47)
        Me.MassClearButton.TabIndex = 96
        Me.MassClearButton.Text = "Mass Tag Clear"
        Me.MassClearButton.UseVisualStyleBackColor = True
        '
        'RescanPortsButton
        '
        Me.RescanPortsButton.Location = New System.Drawing.Point(12, 39)
        Me.RescanPortsButton.Name = "btnRescanCOMPorts"
        Me.RescanPortsButton.Size = New System.Drawing.Size(96, 23)
        Me.RescanPortsButton.TabIndex = 101
        Me.RescanPortsButton.Text = "Rescan Ports"
        Me.RescanPortsButton.UseVisualStyleBackColor = True
        '
        'PortLabel
        '
        Me.PortLabel.AutoSize = True
        Me.PortLabel.Location = New System.Drawing.Point(305, 9)
        Me.PortLabel.Name = "Label1"
        Me.PortLabel.Size = New System.Drawing.Size(82, 13)
        Me.PortLabel.TabIndex = 94
        Me.PortLabel.Text = "TX Power (dBm):"
        '
        'TxPowerUpDown
        '
        Me.TxPowerUpDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxPowerUpDown.Location = New System.Drawing.Point(319, 22)
        Me.TxPowerUpDown.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.TxPowerUpDown.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.TxPowerUpDown.Name = "nudTXPower"
        Me.TxPowerUpDown.Size = New System.Drawing.Size(54, 26)
        Me.TxPowerUpDown.TabIndex = 93
        Me.TxPowerUpDown.Value = New Decimal(New Integer() {18, 0, 0, 0})
        '
        'PortComboBox
        '
        Me.PortComboBox.FormattingEnabled = True
        Me.PortComboBox.Location = New System.Drawing.Point(12, 12)
        Me.PortComboBox.Name = "cboPort"
        Me.PortComboBox.Size = New System.Drawing.Size(96, 21)
        Me.PortComboBox.TabIndex = 92
        '
        'ConnectButton
        '
        Me.ConnectButton.Location = New System.Drawing.Point(114, 8)
        Me.ConnectButton.Name = "btnConnect"
        Me.ConnectButton.Size = New System.Drawing.Size(96, 26)
        Me.ConnectButton.TabIndex = 91
        Me.ConnectButton.Text = "Connect..."
        Me.ConnectButton.UseVisualStyleBackColor = True
        '
        'TagListView
        '
        Me.TagListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TagListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.RowNumberColumn, Me.TagTidColumn, Me.NewEpcColumn, Me.StatusColumn})
        Me.TagListView.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TagListView.Location = New System.Drawing.Point(12, 161)
        Me.TagListView.Name = "lsvTagList"
        Me.TagListView.Size = New System.Drawing.Size(1172, 511)
        Me.TagListView.TabIndex = 113
        Me.TagListView.UseCompatibleStateImageBehavior = False
        Me.TagListView.View = System.Windows.Forms.View.Details
        '
        'TagTidColumn
        '
        Me.TagTidColumn.Text = "Old Tag TID"
        Me.TagTidColumn.Width = 366
        '
        'NewEpcColumn
        '
        Me.NewEpcColumn.Text = "New Tag EPC"
        Me.NewEpcColumn.Width = 412
        '
        'StatusColumn
        '
        Me.StatusColumn.Text = "Status"
        Me.StatusColumn.Width = 267
        '
        'CountTitleLabel
        '
        Me.CountTitleLabel.AutoSize = True
        Me.CountTitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.CountTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountTitleLabel.Location = New System.Drawing.Point(205, 123)
        Me.CountTitleLabel.Name = "Label4"
        Me.CountTitleLabel.Size = New System.Drawing.Size(65, 24)
        Me.CountTitleLabel.TabIndex = 114
        Me.CountTitleLabel.Text = "Count:"
        '
        'CountLabel
        '
        Me.CountLabel.AutoSize = True
        Me.CountLabel.BackColor = System.Drawing.Color.Transparent
        Me.CountLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CountLabel.Location = New System.Drawing.Point(276, 123)
        Me.CountLabel.Name = "lblCount"
        Me.CountLabel.Size = New System.Drawing.Size(15, 24)
        Me.CountLabel.TabIndex = 115
        Me.CountLabel.Text = "-"
        '
        'UniqueEpcCheckBox
        '
        Me.UniqueEpcCheckBox.AutoSize = True
        Me.UniqueEpcCheckBox.Location = New System.Drawing.Point(209, 90)
        Me.UniqueEpcCheckBox.Name = "cbUniqueEPC"
        Me.UniqueEpcCheckBox.Size = New System.Drawing.Size(117, 17)
        Me.UniqueEpcCheckBox.TabIndex = 116
        Me.UniqueEpcCheckBox.Text = "Use Unique EPCs"
        Me.UniqueEpcCheckBox.UseVisualStyleBackColor = True
        '
        'RowNumberColumn
        '
        Me.RowNumberColumn.Text = "Row #"
        Me.RowNumberColumn.Width = 40
        '
        'frmMassTagClear
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1196, 684)
        Me.Controls.Add(Me.UniqueEpcCheckBox)
        Me.Controls.Add(Me.CountTitleLabel)
        Me.Controls.Add(Me.CountLabel)
        Me.Controls.Add(Me.TagListView)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ReaderSerialLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ChipIdLabel)
        Me.Controls.Add(Me.ReaderStatusLabel)
        Me.Controls.Add(Me.StatusMessageLabel)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.FirmwareVersionLabel)
        Me.Controls.Add(Me.MassClearButton)
        Me.Controls.Add(Me.RescanPortsButton)
        Me.Controls.Add(Me.PortLabel)
        Me.Controls.Add(Me.TxPowerUpDown)
        Me.Controls.Add(Me.PortComboBox)
        Me.Controls.Add(Me.ConnectButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMassTagClear"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mass Tag Clear"
        CType(Me.TxPowerUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ReaderSerialLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ChipIdLabel As System.Windows.Forms.Label
    Friend WithEvents ReaderStatusLabel As System.Windows.Forms.Label
    Friend WithEvents StatusMessageLabel As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents FirmwareVersionLabel As System.Windows.Forms.Label
    Friend WithEvents MassClearButton As System.Windows.Forms.Button
    Friend WithEvents RescanPortsButton As System.Windows.Forms.Button
    Friend WithEvents PortLabel As System.Windows.Forms.Label
    Friend WithEvents TxPowerUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents PortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
    Friend WithEvents TagListView As System.Windows.Forms.ListView
    Friend WithEvents TagTidColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents CountTitleLabel As System.Windows.Forms.Label
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents NewEpcColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents UniqueEpcCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RowNumberColumn As System.Windows.Forms.ColumnHeader
End Class
