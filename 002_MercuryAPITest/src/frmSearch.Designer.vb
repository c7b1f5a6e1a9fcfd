<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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
    Private components As System.ComponentModel.IContainer
    Friend WithEvents ReaderTimer As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ReaderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TagList = New System.Windows.Forms.DataGridView()
        Me.TagIdColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RssiColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ReaderStatusLabel = New System.Windows.Forms.Label()
        Me.PromptLabel = New System.Windows.Forms.Label()
        Me.TxPowerInput = New System.Windows.Forms.NumericUpDown()
        CType(Me.TagList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxPowerInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ReaderTimer
        '
        Me.ReaderTimer.Interval = 2500
        '
        'TagList
        '
        Me.TagList.AllowUserToAddRows = False
        Me.TagList.AllowUserToDeleteRows = False
        Me.TagList.AllowUserToResizeColumns = False
        Me.TagList.AllowUserToResizeRows = False
        Me.TagList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TagList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.TagList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TagList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TagIdColumn, Me.RssiColumn})
        Me.TagList.Location = New System.Drawing.Point(12, 68)
        Me.TagList.Name = "dgvTagList"
        Me.TagList.ReadOnly = True
        Me.TagList.RowHeadersVisible = False
        Me.TagList.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TagList.RowTemplate.Height = 32
        Me.TagList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TagList.Size = New System.Drawing.Size(717, 318)
        Me.TagList.TabIndex = 0
        '
        'TagIdColumn
        '
        Me.TagIdColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TagIdColumn.HeaderText = "Found Tags"
        Me.TagIdColumn.Name = "colTagId"
        Me.TagIdColumn.ReadOnly = True
        '
        'RssiColumn
        '
        Me.RssiColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.RssiColumn.HeaderText = "RSSI"
        Me.RssiColumn.Name = "colRSSI"
        Me.RssiColumn.ReadOnly = True
        Me.RssiColumn.Width = 76
        '
        'ReaderStatusLabel
        '
        Me.ReaderStatusLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ReaderStatusLabel.BackColor = System.Drawing.Color.LightPink
        Me.ReaderStatusLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ReaderStatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReaderStatusLabel.Location = New System.Drawing.Point(12, 391)
        Me.ReaderStatusLabel.Name = "lblReaderStatus"
        Me.ReaderStatusLabel.Size = New System.Drawing.Size(252, 26)
        Me.ReaderStatusLabel.TabIndex = 3
        Me.ReaderStatusLabel.Text = "Not Connected To Reader"
        Me.ReaderStatusLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PromptLabel
        '
        Me.PromptLabel.AutoSize = True
        Me.PromptLabel.Location = New System.Drawing.Point(9, 9)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(82, 13)
        Me.PromptLabel.TabIndex = 72
        Me.PromptLabel.Text = "Read TX Power"
        '
        'TxPowerInput
        '
        Me.TxPowerInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxPowerInput.Location = New System.Drawing.Point(23, 22)
        Me.TxPowerInput.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.TxPowerInput.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.TxPowerInput.Name = "nudTXPower"
        Me.TxPowerInput.Size = New System.Drawing.Size(54, 26)
        Me.TxPowerInput.TabIndex = 71
        Me.TxPowerInput.Value = New Decimal(New Integer() {18, 0, 0, 0})
        '
        'frmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(741, 422)
        Me.Controls.Add(Me.PromptLabel)
        Me.Controls.Add(Me.TxPowerInput)
        Me.Controls.Add(Me.ReaderStatusLabel)
        Me.Controls.Add(Me.TagList)
        Me.Name = "frmSearch"
        Me.Text = "frmSearch"
        CType(Me.TagList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxPowerInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TagList As System.Windows.Forms.DataGridView
    Friend WithEvents TagIdColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RssiColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ReaderStatusLabel As System.Windows.Forms.Label
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents TxPowerInput As System.Windows.Forms.NumericUpDown
End Class
