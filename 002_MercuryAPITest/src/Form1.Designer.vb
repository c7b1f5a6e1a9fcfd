<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
		Me.PortComboBox = New System.Windows.Forms.ComboBox()
		Me.ConnectButton = New System.Windows.Forms.Button()
		Me.ReaderStatusStrip = New System.Windows.Forms.StatusStrip()
		Me.ReaderStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
		Me.BootLoaderVersionLabel = New System.Windows.Forms.Label()
		Me.FirmwareVersionLabel = New System.Windows.Forms.Label()
		Me.ApplicationFirmwareDateLabel = New System.Windows.Forms.Label()
		Me.HardwareVersionLabel = New System.Windows.Forms.Label()
		Me.SupportedProtocolsLabel = New System.Windows.Forms.Label()
		Me.BootLoaderCaptionLabel = New System.Windows.Forms.Label()
		Me.FirmwareCaptionLabel = New System.Windows.Forms.Label()
		Me.ApplicationDateCaptionLabel = New System.Windows.Forms.Label()
		Me.HardwareCaptionLabel = New System.Windows.Forms.Label()
		Me.ProtocolsCaptionLabel = New System.Windows.Forms.Label()
		Me.TagReadGroupBox = New System.Windows.Forms.GroupBox()
		Me.FirstActionButton = New System.Windows.Forms.Button()
		Me.ReadSingleTagButton = New System.Windows.Forms.Button()
		Me.ReadTidButton = New System.Windows.Forms.Button()
		Me.ClearTagBufferButton = New System.Windows.Forms.Button()
		Me.TagCountLabel = New System.Windows.Forms.Label()
		Me.TagListView = New System.Windows.Forms.ListView()
		Me.EpcColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ReadCountColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.RssiColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.TagContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.KillTagMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.GetTagsButton = New System.Windows.Forms.Button()
		Me.ReadMultipleButton = New System.Windows.Forms.Button()
		Me.AutoIncrementCheckBox = New System.Windows.Forms.CheckBox()
		Me.IncrementButton = New System.Windows.Forms.Button()
		Me.TagIdTextBox = New System.Windows.Forms.MaskedTextBox()
		Me.WriteIdButton = New System.Windows.Forms.Button()
		Me.SecondActionButton = New System.Windows.Forms.Button()
		Me.ReaderStatusStrip.SuspendLayout()
		Me.TagReadGroupBox.SuspendLayout()
		Me.TagContextMenu.SuspendLayout()
		Me.SuspendLayout()
		'
		'cboPort
		'
		Me.PortComboBox.FormattingEnabled = True
		Me.PortComboBox.Location = New System.Drawing.Point(12, 12)
		Me.PortComboBox.Name = "cboPort"
		Me.PortComboBox.Size = New System.Drawing.Size(110, 21)
		Me.PortComboBox.TabIndex = 5
		'
		'btnConnect
		'
		Me.ConnectButton.Location = New System.Drawing.Point(12, 39)
		Me.ConnectButton.Name = "btnConnect"
		Me.ConnectButton.Size = New System.Drawing.Size(110, 26)
		Me.ConnectButton.TabIndex = 4
		Me.ConnectButton.Text = "Connect"
		Me.ConnectButton.UseVisualStyleBackColor = True
		'
		'StatusStrip1
		'
		Me.ReaderStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReaderStatusLabel})
		Me.ReaderStatusStrip.Location = New System.Drawing.Point(0, 488)
		Me.ReaderStatusStrip.Name = "StatusStrip1"
		Me.ReaderStatusStrip.Size = New System.Drawing.Size(648, 22)
		Me.ReaderStatusStrip.TabIndex = 6
		Me.ReaderStatusStrip.Text = "StatusStrip1"
		'
		'tsslReaderStatus
		'
		Me.ReaderStatusLabel.Name = "tsslReaderStatus"
		Me.ReaderStatusLabel.Size = New System.Drawing.Size(78, 17)
		Me.ReaderStatusLabel.Text = "NOT CONNECTED"
		'
		'lblBLVersion
		'
		Me.BootLoaderVersionLabel.AutoSize = True
		Me.BootLoaderVersionLabel.BackColor = System.Drawing.Color.Transparent
		Me.BootLoaderVersionLabel.Location = New System.Drawing.Point(260, 61)
		Me.BootLoaderVersionLabel.Name = "lblBLVersion"
		Me.BootLoaderVersionLabel.Size = New System.Drawing.Size(10, 13)
		Me.BootLoaderVersionLabel.TabIndex = 36
		Me.BootLoaderVersionLabel.Text = "-"
		'
		'lblFWVersion
		'
		Me.FirmwareVersionLabel.AutoSize = True
		Me.FirmwareVersionLabel.BackColor = System.Drawing.Color.Transparent
		Me.FirmwareVersionLabel.Location = New System.Drawing.Point(260, 48)
		Me.FirmwareVersionLabel.Name = "lblFWVersion"
		Me.FirmwareVersionLabel.Size = New System.Drawing.Size(10, 13)
		Me.FirmwareVersionLabel.TabIndex = 35
		Me.FirmwareVersionLabel.Text = "-"
		'
		'lblApplicationFWDate
		'
		Me.ApplicationFirmwareDateLabel.AutoSize = True
		Me.ApplicationFirmwareDateLabel.BackColor = System.Drawing.Color.Transparent
		Me.ApplicationFirmwareDateLabel.Location = New System.Drawing.Point(260, 35)
		Me.ApplicationFirmwareDateLabel.Name = "lblApplicationFWDate"
		Me.ApplicationFirmwareDateLabel.Size = New System.Drawing.Size(10, 13)
		Me.ApplicationFirmwareDateLabel.TabIndex = 33
		Me.ApplicationFirmwareDateLabel.Text = "-"
		'
		'lblHWVersion
		'
		Me.HardwareVersionLabel.AutoSize = True
		Me.HardwareVersionLabel.BackColor = System.Drawing.Color.Transparent
		Me.HardwareVersionLabel.Location = New System.Drawing.Point(260, 22)
		Me.HardwareVersionLabel.Name = "lblHWVersion"
		Me.HardwareVersionLabel.Size = New System.Drawing.Size(10, 13)
		Me.HardwareVersionLabel.TabIndex = 32
		Me.HardwareVersionLabel.Text = "-"
		'
		'lblSupportedProtocols
		'
		Me.SupportedProtocolsLabel.AutoSize = True
		Me.SupportedProtocolsLabel.BackColor = System.Drawing.Color.Transparent
		Me.SupportedProtocolsLabel.Location = New System.Drawing.Point(260, 9)
		Me.SupportedProtocolsLabel.Name = "lblSupportedProtocols"
		Me.SupportedProtocolsLabel.Size = New System.Drawing.Size(10, 13)
		Me.SupportedProtocolsLabel.TabIndex = 31
		Me.SupportedProtocolsLabel.Text = "-"
		'
		'Label8
		'
		Me.BootLoaderCaptionLabel.AutoSize = True
		Me.BootLoaderCaptionLabel.BackColor = System.Drawing.Color.Transparent
		Me.BootLoaderCaptionLabel.Location = New System.Drawing.Point(162, 61)
		Me.BootLoaderCaptionLabel.Name = "Label8"
		Me.BootLoaderCaptionLabel.Size = New System.Drawing.Size(99, 13)
		Me.BootLoaderCaptionLabel.TabIndex = 29
		Me.BootLoaderCaptionLabel.Text = "Bootloader Version:"
		'
		'Label7
		'
		Me.FirmwareCaptionLabel.AutoSize = True
		Me.FirmwareCaptionLabel.BackColor = System.Drawing.Color.Transparent
		Me.FirmwareCaptionLabel.Location = New System.Drawing.Point(141, 48)
		Me.FirmwareCaptionLabel.Name = "Label7"
		Me.FirmwareCaptionLabel.Size = New System.Drawing.Size(120, 13)
		Me.FirmwareCaptionLabel.TabIndex = 28
		Me.FirmwareCaptionLabel.Text = "Application FW Version:"
		'
		'Label5
		'
		Me.ApplicationDateCaptionLabel.AutoSize = True
		Me.ApplicationDateCaptionLabel.BackColor = System.Drawing.Color.Transparent
		Me.ApplicationDateCaptionLabel.Location = New System.Drawing.Point(153, 35)
		Me.ApplicationDateCaptionLabel.Name = "Label5"
		Me.ApplicationDateCaptionLabel.Size = New System.Drawing.Size(108, 13)
		Me.ApplicationDateCaptionLabel.TabIndex = 26
		Me.ApplicationDateCaptionLabel.Text = "Application FW Build:"
		'
		'Label4
		'
		Me.HardwareCaptionLabel.AutoSize = True
		Me.HardwareCaptionLabel.BackColor = System.Drawing.Color.Transparent
		Me.HardwareCaptionLabel.Location = New System.Drawing.Point(167, 22)
		Me.HardwareCaptionLabel.Name = "Label4"
		Me.HardwareCaptionLabel.Size = New System.Drawing.Size(94, 13)
		Me.HardwareCaptionLabel.TabIndex = 25
		Me.HardwareCaptionLabel.Text = "Hardware Version:"
		'
		'Label3
		'
		Me.ProtocolsCaptionLabel.AutoSize = True
		Me.ProtocolsCaptionLabel.BackColor = System.Drawing.Color.Transparent
		Me.ProtocolsCaptionLabel.Location = New System.Drawing.Point(155, 9)
		Me.ProtocolsCaptionLabel.Name = "Label3"
		Me.ProtocolsCaptionLabel.Size = New System.Drawing.Size(106, 13)
		Me.ProtocolsCaptionLabel.TabIndex = 24
		Me.ProtocolsCaptionLabel.Text = "Supported Protocols:"
		'
		'grpTagRead
		'
		Me.TagReadGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TagReadGroupBox.Controls.Add(Me.SecondActionButton)
		Me.TagReadGroupBox.Controls.Add(Me.FirstActionButton)
		Me.TagReadGroupBox.Controls.Add(Me.ReadSingleTagButton)
		Me.TagReadGroupBox.Controls.Add(Me.ReadTidButton)
		Me.TagReadGroupBox.Controls.Add(Me.ClearTagBufferButton)
		Me.TagReadGroupBox.Controls.Add(Me.TagCountLabel)
		Me.TagReadGroupBox.Controls.Add(Me.TagListView)
		Me.TagReadGroupBox.Controls.Add(Me.GetTagsButton)
		Me.TagReadGroupBox.Controls.Add(Me.ReadMultipleButton)
		Me.TagReadGroupBox.Enabled = False
		Me.TagReadGroupBox.Location = New System.Drawing.Point(12, 115)
		Me.TagReadGroupBox.Name = "grpTagRead"
		Me.TagReadGroupBox.Size = New System.Drawing.Size(624, 270)
		Me.TagReadGroupBox.TabIndex = 37
		Me.TagReadGroupBox.TabStop = False
		Me.TagReadGroupBox.Text = "Tag Read"
		'
		'Button1
		'
		Me.FirstActionButton.Location = New System.Drawing.Point(6, 209)
		Me.FirstActionButton.Name = "Button1"
		Me.FirstActionButton.Size = New System.Drawing.Size(91, 23)
		Me.FirstActionButton.TabIndex = 7
		Me.FirstActionButton.Text = "Read Tag Single"
		Me.FirstActionButton.UseVisualStyleBackColor = True
		'
		'btnReadTagSingle
		'
		Me.ReadSingleTagButton.Location = New System.Drawing.Point(6, 122)
		Me.ReadSingleTagButton.Name = "btnReadTagSingle"
		Me.ReadSingleTagButton.Size = New System.Drawing.Size(91, 23)
		Me.ReadSingleTagButton.TabIndex = 6
		Me.ReadSingleTagButton.Text = "Read Single"
		Me.ReadSingleTagButton.UseVisualStyleBackColor = True
		'
		'btnReadTID
		'
		Me.ReadTidButton.Location = New System.Drawing.Point(6, 93)
		Me.ReadTidButton.Name = "btnReadTID"
		Me.ReadTidButton.Size = New System.Drawing.Size(91, 23)
		Me.ReadTidButton.TabIndex = 5
		Me.ReadTidButton.Text = "Read TID"
		Me.ReadTidButton.UseVisualStyleBackColor = True
		'
		'btnClearTagBuffer
		'
		Me.ClearTagBufferButton.Location = New System.Drawing.Point(6, 180)
		Me.ClearTagBufferButton.Name = "btnClearTagBuffer"
		Me.ClearTagBufferButton.Size = New System.Drawing.Size(91, 23)
		Me.ClearTagBufferButton.TabIndex = 4
		Me.ClearTagBufferButton.Text = "Clear Tag Buffer"
		Me.ClearTagBufferButton.UseVisualStyleBackColor = True
		'
		'lblNumTags
		'
		Me.TagCountLabel.AutoSize = True
		Me.TagCountLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TagCountLabel.Location = New System.Drawing.Point(24, 19)
		Me.TagCountLabel.Name = "lblNumTags"
		Me.TagCountLabel.Size = New System.Drawing.Size(52, 24)
		Me.TagCountLabel.TabIndex = 3
		Me.TagCountLabel.Text = "Tags"
		'
		'lsvTags
		'
		Me.TagListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TagListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.EpcColumnHeader, Me.ReadCountColumnHeader, Me.RssiColumnHeader})
		Me.TagListView.ContextMenuStrip = Me.TagContextMenu
		Me.TagListView.Location = New System.Drawing.Point(103, 19)
		Me.TagListView.Name = "lsvTags"
		Me.TagListView.Size = New System.Drawing.Size(515, 245)
		Me.TagListView.TabIndex = 2
		Me.TagListView.UseCompatibleStateImageBehavior = False
		Me.TagListView.View = System.Windows.Forms.View.Details
		'
		'colEPC
		'
		Me.EpcColumnHeader.Text = "EPC"
		Me.EpcColumnHeader.Width = 380
		'
		'colReadCount
		'
		Me.ReadCountColumnHeader.Text = "RC"
		'
		'colRSSI
		'
		Me.RssiColumnHeader.Text = "RSSI"
		'
		'ContextMenuStrip1
		'
		Me.TagContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KillTagMenuItem})
		Me.TagContextMenu.Name = "ContextMenuStrip1"
		Me.TagContextMenu.Size = New System.Drawing.Size(114, 26)
		'
		'tsmiKillTag
		'
		Me.KillTagMenuItem.Name = "tsmiKillTag"
		Me.KillTagMenuItem.Size = New System.Drawing.Size(113, 22)
		Me.KillTagMenuItem.Text = "Kill Tag"
		'
		'btnGetTags
		'
		Me.GetTagsButton.Location = New System.Drawing.Point(6, 151)
		Me.GetTagsButton.Name = "btnGetTags"
		Me.GetTagsButton.Size = New System.Drawing.Size(91, 23)
		Me.GetTagsButton.TabIndex = 1
		Me.GetTagsButton.Text = "Get Tags ()"
		Me.GetTagsButton.UseVisualStyleBackColor = True
		'
		'btnReadMultiple
		'
		Me.ReadMultipleButton.Location = New System.Drawing.Point(6, 64)
		Me.ReadMultipleButton.Name = "btnReadMultiple"
		Me.ReadMultipleButton.Size = New System.Drawing.Size(91, 23)
		Me.ReadMultipleButton.TabIndex = 0
		Me.ReadMultipleButton.Text = "Read Multiple"
		Me.ReadMultipleButton.UseVisualStyleBackColor = True
		'
		'cbAutoIncrement
		'
		Me.AutoIncrementCheckBox.AutoSize = True
		Me.AutoIncrementCheckBox.Location = New System.Drawing.Point(294, 411)
		Me.AutoIncrementCheckBox.Name = "cbAutoIncrement"
		Me.AutoIncrementCheckBox.Size = New System.Drawing.Size(98, 17)
		Me.AutoIncrementCheckBox.TabIndex = 78
		Me.AutoIncrementCheckBox.Text = "Auto Increment"
		Me.AutoIncrementCheckBox.UseVisualStyleBackColor = True
		'
		'btnIncrement
		'
		Me.IncrementButton.Location = New System.Drawing.Point(222, 407)
		Me.IncrementButton.Name = "btnIncrement"
		Me.IncrementButton.Size = New System.Drawing.Size(66, 23)
		Me.IncrementButton.TabIndex = 77
		Me.IncrementButton.Text = "Increment"
		Me.IncrementButton.UseVisualStyleBackColor = True
		'
		'txtTagID
		'
		Me.TagIdTextBox.CutCopyMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
		Me.TagIdTextBox.Location = New System.Drawing.Point(18, 409)
		Me.TagIdTextBox.Mask = "00:00:00:00:00:00:00:00:00:00:00:00"
		Me.TagIdTextBox.Name = "txtTagID"
		Me.TagIdTextBox.Size = New System.Drawing.Size(198, 20)
		Me.TagIdTextBox.TabIndex = 76
		'
		'btnWriteID
		'
		Me.WriteIdButton.Enabled = False
		Me.WriteIdButton.Location = New System.Drawing.Point(18, 435)
		Me.WriteIdButton.Name = "btnWriteID"
		Me.WriteIdButton.Size = New System.Drawing.Size(113, 23)
		Me.WriteIdButton.TabIndex = 75
		Me.WriteIdButton.Text = "Write Tag ID"
		Me.WriteIdButton.UseVisualStyleBackColor = True
		'
		'Button2
		'
		Me.SecondActionButton.Location = New System.Drawing.Point(6, 238)
		Me.SecondActionButton.Name = "Button2"
		Me.SecondActionButton.Size = New System.Drawing.Size(91, 23)
		Me.SecondActionButton.TabIndex = 8
		Me.SecondActionButton.Text = "Clear Tag Buffer"
		Me.SecondActionButton.UseVisualStyleBackColor = True
		'
		'Form1
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(648, 510)
		Me.Controls.Add(Me.AutoIncrementCheckBox)
		Me.Controls.Add(Me.IncrementButton)
		Me.Controls.Add(Me.TagIdTextBox)
		Me.Controls.Add(Me.WriteIdButton)
		Me.Controls.Add(Me.TagReadGroupBox)
		Me.Controls.Add(Me.BootLoaderVersionLabel)
		Me.Controls.Add(Me.FirmwareVersionLabel)
		Me.Controls.Add(Me.ApplicationFirmwareDateLabel)
		Me.Controls.Add(Me.HardwareVersionLabel)
		Me.Controls.Add(Me.SupportedProtocolsLabel)
		Me.Controls.Add(Me.BootLoaderCaptionLabel)
		Me.Controls.Add(Me.FirmwareCaptionLabel)
		Me.Controls.Add(Me.ApplicationDateCaptionLabel)
		Me.Controls.Add(Me.HardwareCaptionLabel)
		Me.Controls.Add(Me.ProtocolsCaptionLabel)
		Me.Controls.Add(Me.ReaderStatusStrip)
		Me.Controls.Add(Me.PortComboBox)
		Me.Controls.Add(Me.ConnectButton)
		Me.Name = "Form1"
		Me.Text = "Form1"
		Me.ReaderStatusStrip.ResumeLayout(False)
		Me.ReaderStatusStrip.PerformLayout()
		Me.TagReadGroupBox.ResumeLayout(False)
		Me.TagReadGroupBox.PerformLayout()
		Me.TagContextMenu.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents PortComboBox As System.Windows.Forms.ComboBox
	Friend WithEvents ConnectButton As System.Windows.Forms.Button
	Friend WithEvents ReaderStatusStrip As System.Windows.Forms.StatusStrip
	Friend WithEvents ReaderStatusLabel As System.Windows.Forms.ToolStripStatusLabel
	Friend WithEvents BootLoaderVersionLabel As System.Windows.Forms.Label
	Friend WithEvents FirmwareVersionLabel As System.Windows.Forms.Label
	Friend WithEvents ApplicationFirmwareDateLabel As System.Windows.Forms.Label
	Friend WithEvents HardwareVersionLabel As System.Windows.Forms.Label
	Friend WithEvents SupportedProtocolsLabel As System.Windows.Forms.Label
	Friend WithEvents BootLoaderCaptionLabel As System.Windows.Forms.Label
	Friend WithEvents FirmwareCaptionLabel As System.Windows.Forms.Label
	Friend WithEvents ApplicationDateCaptionLabel As System.Windows.Forms.Label
	Friend WithEvents HardwareCaptionLabel As System.Windows.Forms.Label
	Friend WithEvents ProtocolsCaptionLabel As System.Windows.Forms.Label
	Friend WithEvents TagReadGroupBox As System.Windows.Forms.GroupBox
	Friend WithEvents TagListView As System.Windows.Forms.ListView
	Friend WithEvents GetTagsButton As System.Windows.Forms.Button
	Friend WithEvents ReadMultipleButton As System.Windows.Forms.Button
	Friend WithEvents TagCountLabel As System.Windows.Forms.Label
	Friend WithEvents EpcColumnHeader As System.Windows.Forms.ColumnHeader
	Friend WithEvents ReadCountColumnHeader As System.Windows.Forms.ColumnHeader
	Friend WithEvents ClearTagBufferButton As System.Windows.Forms.Button
	Friend WithEvents AutoIncrementCheckBox As System.Windows.Forms.CheckBox
	Friend WithEvents IncrementButton As System.Windows.Forms.Button
	Friend WithEvents TagIdTextBox As System.Windows.Forms.MaskedTextBox
	Friend WithEvents WriteIdButton As System.Windows.Forms.Button
	Friend WithEvents ReadTidButton As System.Windows.Forms.Button
	Friend WithEvents ReadSingleTagButton As System.Windows.Forms.Button
	Friend WithEvents RssiColumnHeader As System.Windows.Forms.ColumnHeader
	Friend WithEvents TagContextMenu As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents KillTagMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents FirstActionButton As System.Windows.Forms.Button
	Friend WithEvents SecondActionButton As System.Windows.Forms.Button

End Class
