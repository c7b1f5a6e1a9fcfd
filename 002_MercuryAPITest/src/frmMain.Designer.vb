<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.InitializeButton = New System.Windows.Forms.Button()
        Me.TagDuplicateButton = New System.Windows.Forms.Button()
        Me.MassTagClearButton = New System.Windows.Forms.Button()
        Me.Form1Button = New System.Windows.Forms.Button()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.FlashFirmwareButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'InitializeButton
        '
        Me.InitializeButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InitializeButton.Location = New System.Drawing.Point(54, 44)
        Me.InitializeButton.Name = "btnInitialize"
        Me.InitializeButton.Size = New System.Drawing.Size(205, 39)
        Me.InitializeButton.TabIndex = 0
        Me.InitializeButton.Text = "Initialize Reader"
        Me.InitializeButton.UseVisualStyleBackColor = True
        '
        'TagDuplicateButton
        '
        Me.TagDuplicateButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TagDuplicateButton.Location = New System.Drawing.Point(54, 101)
        Me.TagDuplicateButton.Name = "btnTagDuplicate"
        Me.TagDuplicateButton.Size = New System.Drawing.Size(205, 39)
        Me.TagDuplicateButton.TabIndex = 1
        Me.TagDuplicateButton.Text = "Duplicate Tags"
        Me.TagDuplicateButton.UseVisualStyleBackColor = True
        '
        'MassTagClearButton
        '
        Me.MassTagClearButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MassTagClearButton.Location = New System.Drawing.Point(54, 158)
        Me.MassTagClearButton.Name = "btnMassTagClear"
        Me.MassTagClearButton.Size = New System.Drawing.Size(205, 39)
        Me.MassTagClearButton.TabIndex = 2
        Me.MassTagClearButton.Text = "Clear Tag Memory"
        Me.MassTagClearButton.UseVisualStyleBackColor = True
        '
        'Form1Button
        '
        Me.Form1Button.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Form1Button.Location = New System.Drawing.Point(54, 215)
        Me.Form1Button.Name = "btnForm1"
        Me.Form1Button.Size = New System.Drawing.Size(205, 39)
        Me.Form1Button.TabIndex = 3
        Me.Form1Button.Text = "Sweep Frequency"
        Me.Form1Button.UseVisualStyleBackColor = True
        '
        'SearchButton
        '
        Me.SearchButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchButton.Location = New System.Drawing.Point(54, 272)
        Me.SearchButton.Name = "btnfrmSearch"
        Me.SearchButton.Size = New System.Drawing.Size(205, 39)
        Me.SearchButton.TabIndex = 4
        Me.SearchButton.Text = "Search Tags"
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'FlashFirmwareButton
        '
        Me.FlashFirmwareButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FlashFirmwareButton.Location = New System.Drawing.Point(54, 329)
        Me.FlashFirmwareButton.Name = "btnFlashFW"
        Me.FlashFirmwareButton.Size = New System.Drawing.Size(205, 39)
        Me.FlashFirmwareButton.TabIndex = 5
        Me.FlashFirmwareButton.Text = "Flash Firmware"
        Me.FlashFirmwareButton.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(312, 397)
        Me.Controls.Add(Me.FlashFirmwareButton)
        Me.Controls.Add(Me.SearchButton)
        Me.Controls.Add(Me.Form1Button)
        Me.Controls.Add(Me.MassTagClearButton)
        Me.Controls.Add(Me.TagDuplicateButton)
        Me.Controls.Add(Me.InitializeButton)
        Me.Name = "frmMain"
        Me.Text = "frmMain"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InitializeButton As System.Windows.Forms.Button
    Friend WithEvents TagDuplicateButton As System.Windows.Forms.Button
    Friend WithEvents MassTagClearButton As System.Windows.Forms.Button
    Friend WithEvents Form1Button As System.Windows.Forms.Button
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents FlashFirmwareButton As System.Windows.Forms.Button
End Class
