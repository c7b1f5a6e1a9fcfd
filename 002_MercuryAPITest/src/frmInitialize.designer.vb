<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInitialize
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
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
        Me.components = New System.ComponentModel.Container()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.AutoIncrementCheckBox = New System.Windows.Forms.CheckBox()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ReaderStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TagsLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SlotsLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.EpcCrcErrorsLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ResponseCrcErrorsLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.CollisionsLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.RoundsLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SeparatorLabel = New System.Windows.Forms.Label()
        Me.FirmwareVersionLabel = New System.Windows.Forms.Label()
        Me.InventoryButton = New System.Windows.Forms.Button()
        Me.TagList = New System.Windows.Forms.ListBox()
        Me.StatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RescanPortsButton = New System.Windows.Forms.Button()
        Me.BackColorTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TxPowerLabel = New System.Windows.Forms.Label()
        Me.TxPowerInput = New System.Windows.Forms.NumericUpDown()
        Me.PortComboBox = New System.Windows.Forms.ComboBox()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.IncrementButton = New System.Windows.Forms.Button()
        Me.TagIdTextBox = New System.Windows.Forms.MaskedTextBox()
        Me.WriteIdButton = New System.Windows.Forms.Button()
        Me.ReaderStateLabel = New System.Windows.Forms.Label()
        Me.RescanButton = New System.Windows.Forms.Button()
        Me.ReloadButton = New System.Windows.Forms.Button()
        Me.ChipIdCaption = New System.Windows.Forms.Label()
        Me.ChipIdLabel = New System.Windows.Forms.Label()
        Me.InventoryWithTidButton = New System.Windows.Forms.Button()
        Me.Use128BitCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReadTagButton = New System.Windows.Forms.Button()
        Me.KillSelectedTagButton = New System.Windows.Forms.Button()
        Me.ReaderSnCaption = New System.Windows.Forms.Label()
        Me.ReaderSnLabel = New System.Windows.Forms.Label()
        Me.PcTextBox = New System.Windows.Forms.MaskedTextBox()
        Me.PrcCheckBox = New System.Windows.Forms.CheckBox()
        Me.StatusStrip.SuspendLayout()
        CType(Me.TxPowerInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusLabel
        '
        Me.StatusLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(12, 364)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(270, 43)
        Me.StatusLabel.TabIndex = 75
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AutoIncrementCheckBox
        '
        Me.AutoIncrementCheckBox.AutoSize = True
        Me.AutoIncrementCheckBox.Location = New System.Drawing.Point(347, 110)
        Me.AutoIncrementCheckBox.Name = "cbAutoIncrement"
        Me.AutoIncrementCheckBox.Size = New System.Drawing.Size(98, 17)
        Me.AutoIncrementCheckBox.TabIndex = 74
        Me.AutoIncrementCheckBox.Text = "AutoIncrement"
        Me.AutoIncrementCheckBox.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.AutoSize = False
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReaderStatus, Me.TagsLabel, Me.SlotsLabel, Me.EpcCrcErrorsLabel, Me.ResponseCrcErrorsLabel, Me.CollisionsLabel, Me.RoundsLabel})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 415)
        Me.StatusStrip.Name = "StatusStrip1"
        Me.StatusStrip.Size = New System.Drawing.Size(486, 22)
        Me.StatusStrip.SizingGrip = False
        Me.StatusStrip.TabIndex = 70
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'ReaderStatus
        '
        Me.ReaderStatus.Name = "ReaderStatus"
        Me.ReaderStatus.Size = New System.Drawing.Size(145, 17)
        Me.ReaderStatus.Spring = True
        '
        'TagsLabel
        '
        Me.TagsLabel.Name = "lblTags"
        Me.TagsLabel.Size = New System.Drawing.Size(44, 17)
        Me.TagsLabel.Text = "Tags: 0"
        '
        'SlotsLabel
        '
        Me.SlotsLabel.Name = "lblSlots"
        Me.SlotsLabel.Size = New System.Drawing.Size(44, 17)
        Me.SlotsLabel.Text = "Slots: 0"
        '
        'EpcCrcErrorsLabel
        '
        Me.EpcCrcErrorsLabel.Name = "lblEPCCRCErrors"
        Me.EpcCrcErrorsLabel.Size = New System.Drawing.Size(40, 17)
        Me.EpcCrcErrorsLabel.Text = "EPC: 0"
        '
        'ResponseCrcErrorsLabel
        '
        Me.ResponseCrcErrorsLabel.Name = "lblResponseCRCErrors"
        Me.ResponseCrcErrorsLabel.Size = New System.Drawing.Size(69, 17)
        Me.ResponseCrcErrorsLabel.Text = "Response: 0"
        '
        'CollisionsLabel
        '
        Me.CollisionsLabel.Name = "lblCollisions"
        Me.CollisionsLabel.Size = New System.Drawing.Size(70, 17)
        Me.CollisionsLabel.Text = "Collisions: 0"
        '
        'RoundsLabel
        '
        Me.RoundsLabel.Name = "lblRounds"
        Me.RoundsLabel.Size = New System.Drawing.Size(59, 17)
        Me.RoundsLabel.Text = "Rounds: 0"
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLabel.AutoSize = True
        Me.SeparatorLabel.BackColor = System.Drawing.Color.Transparent
        Me.SeparatorLabel.Location = New System.Drawing.Point(314, 392)
        Me.SeparatorLabel.Name = "Label7"
        Me.SeparatorLabel.Size = New System.Drawing.Size(27, 13)
        Me.SeparatorLabel.TabIndex = 72
        Me.SeparatorLabel.Text = "FW: "
        '
        'FirmwareVersionLabel
        '
        Me.FirmwareVersionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FirmwareVersionLabel.AutoSize = True
        Me.FirmwareVersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.FirmwareVersionLabel.Location = New System.Drawing.Point(347, 392)
        Me.FirmwareVersionLabel.Name = "lblFWVersion"
        Me.FirmwareVersionLabel.Size = New System.Drawing.Size(10, 13)
        Me.FirmwareVersionLabel.TabIndex = 73
        Me.FirmwareVersionLabel.Text = "-"
        '
        'InventoryButton
        '
        Me.InventoryButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InventoryButton.Enabled = False
        Me.InventoryButton.Location = New System.Drawing.Point(349, 173)
        Me.InventoryButton.Name = "btnInventory"
        Me.InventoryButton.Size = New System.Drawing.Size(113, 23)
        Me.InventoryButton.TabIndex = 71
        Me.InventoryButton.Text = "Inventory"
        Me.InventoryButton.UseVisualStyleBackColor = True
        '
        'TagList
        '
        Me.TagList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TagList.FormattingEnabled = True
        Me.TagList.Location = New System.Drawing.Point(12, 173)
        Me.TagList.Name = "lstTagList"
        Me.TagList.Size = New System.Drawing.Size(331, 173)
        Me.TagList.TabIndex = 69
        '
        'StatusTimer
        '
        Me.StatusTimer.Interval = 2000
        '
        'RescanPortsButton
        '
        Me.RescanPortsButton.Location = New System.Drawing.Point(12, 35)
        Me.RescanPortsButton.Name = "btnRescanCOMPorts"
        Me.RescanPortsButton.Size = New System.Drawing.Size(96, 23)
        Me.RescanPortsButton.TabIndex = 76
        Me.RescanPortsButton.Text = "Rescan Ports"
        Me.RescanPortsButton.UseVisualStyleBackColor = True
        '
        'BackColorTimer
        '
        Me.BackColorTimer.Interval = 750
        '
        'TxPowerLabel
        '
        Me.TxPowerLabel.AutoSize = True
        Me.TxPowerLabel.Location = New System.Drawing.Point(305, 5)
        Me.TxPowerLabel.Name = "Label1"
        Me.TxPowerLabel.Size = New System.Drawing.Size(82, 13)
        Me.TxPowerLabel.TabIndex = 68
        Me.TxPowerLabel.Text = "Power (dBm):"
        '
        'TxPowerInput
        '
        Me.TxPowerInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxPowerInput.Location = New System.Drawing.Point(319, 18)
        Me.TxPowerInput.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.TxPowerInput.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.TxPowerInput.Name = "nudTXPower"
        Me.TxPowerInput.Size = New System.Drawing.Size(54, 26)
        Me.TxPowerInput.TabIndex = 67
        Me.TxPowerInput.Value = New Decimal(New Integer() {18, 0, 0, 0})
        '
        'PortComboBox
        '
        Me.PortComboBox.FormattingEnabled = True
        Me.PortComboBox.Location = New System.Drawing.Point(12, 8)
        Me.PortComboBox.Name = "cboPort"
        Me.PortComboBox.Size = New System.Drawing.Size(96, 21)
        Me.PortComboBox.TabIndex = 66
        '
        'ConnectButton
        '
        Me.ConnectButton.Location = New System.Drawing.Point(114, 4)
        Me.ConnectButton.Name = "btnConnect"
        Me.ConnectButton.Size = New System.Drawing.Size(96, 26)
        Me.ConnectButton.TabIndex = 65
        Me.ConnectButton.Text = "Connect"
        Me.ConnectButton.UseVisualStyleBackColor = True
        '
        'IncrementButton
        '
        Me.IncrementButton.Location = New System.Drawing.Point(275, 106)
        Me.IncrementButton.Name = "btnIncrement"
        Me.IncrementButton.Size = New System.Drawing.Size(66, 23)
        Me.IncrementButton.TabIndex = 64
        Me.IncrementButton.Text = "Increment"
        Me.IncrementButton.UseVisualStyleBackColor = True
        '
        'TagIdTextBox
        '
        Me.TagIdTextBox.CutCopyMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.TagIdTextBox.Location = New System.Drawing.Point(16, 109)
        Me.TagIdTextBox.Mask = "AAAAAAAAAAAAAAAAAAAAAAAA"
        Me.TagIdTextBox.Name = "txtTagID"
        Me.TagIdTextBox.Size = New System.Drawing.Size(253, 20)
        Me.TagIdTextBox.TabIndex = 63
        '
        'WriteIdButton
        '
        Me.WriteIdButton.Enabled = False
        Me.WriteIdButton.Location = New System.Drawing.Point(16, 135)
        Me.WriteIdButton.Name = "btnWriteID"
        Me.WriteIdButton.Size = New System.Drawing.Size(113, 23)
        Me.WriteIdButton.TabIndex = 62
        Me.WriteIdButton.Text = "Write Tag"
        Me.WriteIdButton.UseVisualStyleBackColor = True
        '
        'ReaderStateLabel
        '
        Me.ReaderStateLabel.AutoSize = True
        Me.ReaderStateLabel.Location = New System.Drawing.Point(131, 35)
        Me.ReaderStateLabel.Name = "lblReaderStatus"
        Me.ReaderStateLabel.Size = New System.Drawing.Size(55, 13)
        Me.ReaderStateLabel.TabIndex = 77
        Me.ReaderStateLabel.Text = "Reader: ?"
        '
        'RescanButton
        '
        Me.RescanButton.Location = New System.Drawing.Point(114, 53)
        Me.RescanButton.Name = "btnRescan"
        Me.RescanButton.Size = New System.Drawing.Size(72, 26)
        Me.RescanButton.TabIndex = 78
        Me.RescanButton.Text = "Rescan"
        Me.RescanButton.UseVisualStyleBackColor = True
        '
        'ReloadButton
        '
        Me.ReloadButton.Location = New System.Drawing.Point(192, 51)
        Me.ReloadButton.Name = "btnReload"
        Me.ReloadButton.Size = New System.Drawing.Size(72, 26)
        Me.ReloadButton.TabIndex = 79
        Me.ReloadButton.Text = "Reload"
        Me.ReloadButton.UseVisualStyleBackColor = True
        '
        'ChipIdCaption
        '
        Me.ChipIdCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChipIdCaption.AutoSize = True
        Me.ChipIdCaption.BackColor = System.Drawing.Color.Transparent
        Me.ChipIdCaption.Location = New System.Drawing.Point(320, 353)
        Me.ChipIdCaption.Name = "Label2"
        Me.ChipIdCaption.Size = New System.Drawing.Size(21, 13)
        Me.ChipIdCaption.TabIndex = 80
        Me.ChipIdCaption.Text = "ID:"
        '
        'ChipIdLabel
        '
        Me.ChipIdLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChipIdLabel.AutoSize = True
        Me.ChipIdLabel.BackColor = System.Drawing.Color.Transparent
        Me.ChipIdLabel.Location = New System.Drawing.Point(347, 353)
        Me.ChipIdLabel.Name = "lblChipId"
        Me.ChipIdLabel.Size = New System.Drawing.Size(10, 13)
        Me.ChipIdLabel.TabIndex = 81
        Me.ChipIdLabel.Text = "-"
        '
        'InventoryWithTidButton
        '
        Me.InventoryWithTidButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InventoryWithTidButton.Enabled = False
        Me.InventoryWithTidButton.Location = New System.Drawing.Point(349, 202)
        Me.InventoryWithTidButton.Name = "btnInventoryWTID"
        Me.InventoryWithTidButton.Size = New System.Drawing.Size(113, 23)
        Me.InventoryWithTidButton.TabIndex = 82
        Me.InventoryWithTidButton.Text = "Inventory"
        Me.InventoryWithTidButton.UseVisualStyleBackColor = True
        '
        'Use128BitCheckBox
        '
        Me.Use128BitCheckBox.AutoSize = True
        Me.Use128BitCheckBox.Location = New System.Drawing.Point(145, 139)
        Me.Use128BitCheckBox.Name = "cb128bit"
        Me.Use128BitCheckBox.Size = New System.Drawing.Size(58, 17)
        Me.Use128BitCheckBox.TabIndex = 83
        Me.Use128BitCheckBox.Text = "12 Byte"
        Me.Use128BitCheckBox.UseVisualStyleBackColor = True
        '
        'ReadTagButton
        '
        Me.ReadTagButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReadTagButton.Enabled = False
        Me.ReadTagButton.Location = New System.Drawing.Point(349, 270)
        Me.ReadTagButton.Name = "Button1"
        Me.ReadTagButton.Size = New System.Drawing.Size(113, 23)
        Me.ReadTagButton.TabIndex = 84
        Me.ReadTagButton.Text = "Inventory && Kill"
        Me.ReadTagButton.UseVisualStyleBackColor = True
        '
        'KillSelectedTagButton
        '
        Me.KillSelectedTagButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KillSelectedTagButton.Enabled = False
        Me.KillSelectedTagButton.Location = New System.Drawing.Point(349, 314)
        Me.KillSelectedTagButton.Name = "btnKillSelectedTag"
        Me.KillSelectedTagButton.Size = New System.Drawing.Size(113, 23)
        Me.KillSelectedTagButton.TabIndex = 85
        Me.KillSelectedTagButton.Text = "Kill Selected Tag"
        Me.KillSelectedTagButton.UseVisualStyleBackColor = True
        '
        'ReaderSnCaption
        '
        Me.ReaderSnCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReaderSnCaption.AutoSize = True
        Me.ReaderSnCaption.BackColor = System.Drawing.Color.Transparent
        Me.ReaderSnCaption.Location = New System.Drawing.Point(317, 372)
        Me.ReaderSnCaption.Name = "Label3"
        Me.ReaderSnCaption.Size = New System.Drawing.Size(25, 13)
        Me.ReaderSnCaption.TabIndex = 86
        Me.ReaderSnCaption.Text = "SN: "
        '
        'ReaderSnLabel
        '
        Me.ReaderSnLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReaderSnLabel.AutoSize = True
        Me.ReaderSnLabel.BackColor = System.Drawing.Color.Transparent
        Me.ReaderSnLabel.Location = New System.Drawing.Point(347, 372)
        Me.ReaderSnLabel.Name = "lblReaderSN"
        Me.ReaderSnLabel.Size = New System.Drawing.Size(10, 13)
        Me.ReaderSnLabel.TabIndex = 87
        Me.ReaderSnLabel.Text = "-"
        '
        'PcTextBox
        '
        Me.PcTextBox.CutCopyMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.PcTextBox.Location = New System.Drawing.Point(16, 83)
        Me.PcTextBox.Mask = "0\4\00"
        Me.PcTextBox.Name = "txtPC"
        Me.PcTextBox.Size = New System.Drawing.Size(45, 20)
        Me.PcTextBox.TabIndex = 88
        '
        'PrcCheckBox
        '
        Me.PrcCheckBox.AutoSize = True
        Me.PrcCheckBox.Location = New System.Drawing.Point(426, 4)
        Me.PrcCheckBox.Name = "cbPRC"
        Me.PrcCheckBox.Size = New System.Drawing.Size(48, 17)
        Me.PrcCheckBox.TabIndex = 89
        Me.PrcCheckBox.Text = "PRC"
        Me.PrcCheckBox.UseVisualStyleBackColor = True
        '
        'frmInitialize
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(486, 437)
        Me.Controls.Add(Me.PrcCheckBox)
        Me.Controls.Add(Me.PcTextBox)
        Me.Controls.Add(Me.ReaderSnCaption)
        Me.Controls.Add(Me.ReaderSnLabel)
        Me.Controls.Add(Me.KillSelectedTagButton)
        Me.Controls.Add(Me.ReadTagButton)
        Me.Controls.Add(Me.Use128BitCheckBox)
        Me.Controls.Add(Me.InventoryWithTidButton)
        Me.Controls.Add(Me.ChipIdCaption)
        Me.Controls.Add(Me.ChipIdLabel)
        Me.Controls.Add(Me.ReloadButton)
        Me.Controls.Add(Me.RescanButton)
        Me.Controls.Add(Me.ReaderStateLabel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.AutoIncrementCheckBox)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.FirmwareVersionLabel)
        Me.Controls.Add(Me.InventoryButton)
        Me.Controls.Add(Me.TagList)
        Me.Controls.Add(Me.RescanPortsButton)
        Me.Controls.Add(Me.TxPowerLabel)
        Me.Controls.Add(Me.TxPowerInput)
        Me.Controls.Add(Me.PortComboBox)
        Me.Controls.Add(Me.ConnectButton)
        Me.Controls.Add(Me.IncrementButton)
        Me.Controls.Add(Me.TagIdTextBox)
        Me.Controls.Add(Me.WriteIdButton)
        Me.Name = "frmInitialize"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmInitialize"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        CType(Me.TxPowerInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents AutoIncrementCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ReaderStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TagsLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SlotsLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents EpcCrcErrorsLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ResponseCrcErrorsLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents CollisionsLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents RoundsLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents FirmwareVersionLabel As System.Windows.Forms.Label
    Friend WithEvents InventoryButton As System.Windows.Forms.Button
    Friend WithEvents TagList As System.Windows.Forms.ListBox
    Friend WithEvents StatusTimer As System.Windows.Forms.Timer
    Friend WithEvents RescanPortsButton As System.Windows.Forms.Button
    Friend WithEvents BackColorTimer As System.Windows.Forms.Timer
    Friend WithEvents TxPowerLabel As System.Windows.Forms.Label
    Friend WithEvents TxPowerInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents PortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
    Friend WithEvents IncrementButton As System.Windows.Forms.Button
    Friend WithEvents TagIdTextBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents WriteIdButton As System.Windows.Forms.Button
    Friend WithEvents ReaderStateLabel As System.Windows.Forms.Label
    Friend WithEvents RescanButton As System.Windows.Forms.Button
    Friend WithEvents ReloadButton As System.Windows.Forms.Button
    Friend WithEvents ChipIdCaption As System.Windows.Forms.Label
    Friend WithEvents ChipIdLabel As System.Windows.Forms.Label
    Friend WithEvents InventoryWithTidButton As System.Windows.Forms.Button
    Friend WithEvents Use128BitCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReadTagButton As System.Windows.Forms.Button
    Friend WithEvents KillSelectedTagButton As System.Windows.Forms.Button
    Friend WithEvents ReaderSnCaption As System.Windows.Forms.Label
    Friend WithEvents ReaderSnLabel As System.Windows.Forms.Label
    Friend WithEvents PcTextBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents PrcCheckBox As System.Windows.Forms.CheckBox
End Class
