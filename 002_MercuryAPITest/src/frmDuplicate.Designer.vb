<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDuplicate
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
        Me.PortComboBox = New System.Windows.Forms.ComboBox()
        Me.ConnectButton = New System.Windows.Forms.Button()
        Me.ReadButton = New System.Windows.Forms.Button()
        Me.DuplicateButton = New System.Windows.Forms.Button()
        Me.EpcCaptionLabel = New System.Windows.Forms.Label()
        Me.EpcLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.ReaderStateLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'PortComboBox
        '
        Me.PortComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PortComboBox.FormattingEnabled = True
        Me.PortComboBox.Location = New System.Drawing.Point(12, 12)
        Me.PortComboBox.Name = "PortComboBox"
        Me.PortComboBox.Size = New System.Drawing.Size(200, 21)
        Me.PortComboBox.TabIndex = 0
        '
        'ConnectButton
        '
        Me.ConnectButton.Location = New System.Drawing.Point(218, 11)
        Me.ConnectButton.Name = "ConnectButton"
        Me.ConnectButton.Size = New System.Drawing.Size(90, 23)
        Me.ConnectButton.TabIndex = 1
        Me.ConnectButton.Text = "Connect"
        Me.ConnectButton.UseVisualStyleBackColor = True
        '
        'ReadButton
        '
        Me.ReadButton.Enabled = False
        Me.ReadButton.Location = New System.Drawing.Point(12, 50)
        Me.ReadButton.Name = "ReadButton"
        Me.ReadButton.Size = New System.Drawing.Size(90, 23)
        Me.ReadButton.TabIndex = 2
        Me.ReadButton.Text = "Read"
        Me.ReadButton.UseVisualStyleBackColor = True
        '
        'DuplicateButton
        '
        Me.DuplicateButton.Enabled = False
        Me.DuplicateButton.Location = New System.Drawing.Point(218, 50)
        Me.DuplicateButton.Name = "DuplicateButton"
        Me.DuplicateButton.Size = New System.Drawing.Size(90, 23)
        Me.DuplicateButton.TabIndex = 3
        Me.DuplicateButton.Text = "Duplicate"
        Me.DuplicateButton.UseVisualStyleBackColor = True
        '
        'EpcCaptionLabel
        '
        Me.EpcCaptionLabel.AutoSize = True
        Me.EpcCaptionLabel.Location = New System.Drawing.Point(12, 90)
        Me.EpcCaptionLabel.Name = "EpcCaptionLabel"
        Me.EpcCaptionLabel.Size = New System.Drawing.Size(60, 13)
        Me.EpcCaptionLabel.TabIndex = 4
        Me.EpcCaptionLabel.Text = "Read EPC:"
        '
        'EpcLabel
        '
        Me.EpcLabel.AutoSize = True
        Me.EpcLabel.Location = New System.Drawing.Point(78, 90)
        Me.EpcLabel.Name = "EpcLabel"
        Me.EpcLabel.Size = New System.Drawing.Size(230, 13)
        Me.EpcLabel.TabIndex = 5
        Me.EpcLabel.Text = "-"
        '
        'StatusLabel
        '
        Me.StatusLabel.Location = New System.Drawing.Point(12, 120)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(296, 40)
        Me.StatusLabel.TabIndex = 6
        Me.StatusLabel.Text = ""
        '
        'ReaderStateLabel
        '
        Me.ReaderStateLabel.AutoSize = True
        Me.ReaderStateLabel.Location = New System.Drawing.Point(12, 170)
        Me.ReaderStateLabel.Name = "ReaderStateLabel"
        Me.ReaderStateLabel.Size = New System.Drawing.Size(296, 13)
        Me.ReaderStateLabel.TabIndex = 7
        Me.ReaderStateLabel.Text = "Not connected"
        '
        'frmDuplicate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 195)
        Me.Controls.Add(Me.ReaderStateLabel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.EpcLabel)
        Me.Controls.Add(Me.EpcCaptionLabel)
        Me.Controls.Add(Me.DuplicateButton)
        Me.Controls.Add(Me.ReadButton)
        Me.Controls.Add(Me.ConnectButton)
        Me.Controls.Add(Me.PortComboBox)
        Me.Name = "frmDuplicate"
        Me.Text = "Duplicate Tags"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PortComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConnectButton As System.Windows.Forms.Button
    Friend WithEvents ReadButton As System.Windows.Forms.Button
    Friend WithEvents DuplicateButton As System.Windows.Forms.Button
    Friend WithEvents EpcCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents EpcLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents ReaderStateLabel As System.Windows.Forms.Label
End Class
