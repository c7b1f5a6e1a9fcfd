<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFlashFirmware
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFlashFirmware))
        Me.FindReaderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusBar = New System.Windows.Forms.StatusStrip
        Me.ReaderStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.FirmwareStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.FlashButton = New System.Windows.Forms.Button
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'FindReaderTimer
        '
        Me.FindReaderTimer.Interval = 1250
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReaderStatus, Me.FirmwareStatus})
        Me.StatusBar.Location = New System.Drawing.Point(0, 232)
        Me.StatusBar.Name = "StatusStrip1"
        Me.StatusBar.Size = New System.Drawing.Size(488, 22)
        Me.StatusBar.SizingGrip = False
        Me.StatusBar.TabIndex = 1
        Me.StatusBar.Text = "StatusStrip1"
        '
        'ReaderStatus
        '
        Me.ReaderStatus.Name = "ReaderStatus"
        Me.ReaderStatus.Size = New System.Drawing.Size(438, 17)
        Me.ReaderStatus.Spring = True
        '
        'FirmwareStatus
        '
        Me.FirmwareStatus.Name = "tsslFW"
        Me.FirmwareStatus.Size = New System.Drawing.Size(35, 17)
        Me.FirmwareStatus.Text = "N/A"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(60, 101)
        Me.StatusLabel.Name = "lblStatus"
        Me.StatusLabel.Size = New System.Drawing.Size(55, 13)
        Me.StatusLabel.TabIndex = 72
        Me.StatusLabel.Text = "lblStatus"
        '
        'FlashButton
        '
        Me.FlashButton.Enabled = False
        Me.FlashButton.Location = New System.Drawing.Point(264, 101)
        Me.FlashButton.Name = "btnFlashFirmware"
        Me.FlashButton.Size = New System.Drawing.Size(108, 36)
        Me.FlashButton.TabIndex = 73
        Me.FlashButton.Text = "Flash Firmware"
        Me.FlashButton.UseVisualStyleBackColor = True
        '
        'frmFlashFirmware
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(488, 254)
        Me.Controls.Add(Me.FlashButton)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.StatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmFlashFirmware"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Flash Firmware"
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FindReaderTimer As System.Windows.Forms.Timer
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents ReaderStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents FirmwareStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents FlashButton As System.Windows.Forms.Button
End Class
