Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2

Public Class frmSearch
    Private mControl As M5eControl
    Private mReaderPort As String = ""
    ''' <summary>
    ''' Nothing means no tag is highlighted.
    ''' </summary>
    Private mSelectedTag As String = Nothing
    Private Class RowComparer
        Implements IComparer
        Dim _reverse As Integer = 1

        Public Sub New(ByVal order As SortOrder)
            MyBase.New()

            ' SortOrder.None keeps the ascending factor of 1.
            If order = Windows.Forms.SortOrder.Descending Then
                _reverse = -1
            ElseIf order = Windows.Forms.SortOrder.Ascending Then
                _reverse = 1
            End If
        End Sub

        ' This will sort based on the value of the RSSI column.
        ' The column was added to the DataGridView as a text
        ' box column. When accessing the elements in column 1
        ' of the row, make sure that you convert the values
        ' from the cells to int.
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim row1 As DataGridViewRow = CType(x, DataGridViewRow)
            Dim row2 As DataGridViewRow = CType(y, DataGridViewRow)

            ' RSSI is stored as text, so it is converted back to Integer here. A non-numeric cell
            ' would throw.
            Dim rssi1 As Integer = CType(row1.Cells(1).Value, Integer)
            Dim rssi2 As Integer = CType(row2.Cells(1).Value, Integer)

            Dim rtnVal As Integer = 0

            If rssi1 = rssi2 Then
                rtnVal = 0
            ElseIf rssi1 > rssi2 Then
                rtnVal = 1
            ElseIf rssi1 < rssi2 Then
                rtnVal = -1
            End If

            ' If doing descending sort, reverse the return value.
            Return rtnVal * _reverse
        End Function
    End Class

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        UpdateReaderStatus(False)

        ' Replaces the designer's 2500 ms interval, so detection polls every 1.25 seconds.
        ReaderTimer.Interval = 1250
        ReaderTimer.Enabled = True
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        ' The control's handlers come off before it stops, so its last events don't reach the
        ' closed window.
        DisposeCurrentController()
    End Sub

    Private Sub CreateAndStartControl()
        If mControl IsNot Nothing Then
            'We already have one running. Shut it down so that we
            'can get a new instance for the new reader
            DisposeCurrentController()
        End If

        'Create the control and set the default tx power so that
        'we don't damage the external antenna
        mControl = New M5eControl()
        mControl.TxPower = TxPowerInput.Value
        mControl.SerialNumber = mReaderPort

        'Hook our events
        AddHandler mControl.ConnectionStatusChanged, AddressOf OnControlConnectionStatusChange
        AddHandler mControl.RFIDTagsRead, AddressOf OnTagsRead

        'Finally start the control
        mControl.Start()
    End Sub

    Private Sub DisposeCurrentController()
        If mControl Is Nothing Then
            Exit Sub
        End If

        'Remove our events. Then shut it down, wait
        '"forever" for it to shutdown and finally
        'set to nothing so that we can't accidentally use it
        'later
        RemoveHandler mControl.RFIDTagsRead, AddressOf OnTagsRead
        RemoveHandler mControl.ConnectionStatusChanged, AddressOf OnControlConnectionStatusChange
        mControl.ShutdownWithWait(-1)
        mControl = Nothing
    End Sub

    Private Sub OnControlConnectionStatusChange(ByVal connected As Boolean)
        If Me.InvokeRequired Then
            ' Control events arrive on another thread, so this is re-posted to the UI thread.
            ' BeginInvoke returns at once and doesn't block the control's thread.
            Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf OnControlConnectionStatusChange), connected)
        Else
            UpdateReaderStatus(connected)

            If connected Then
                ' Reading starts only after the connection is reported. A disconnect just updates
                ' the status.
                mControl.StartReadTag(-1)
            End If
        End If
    End Sub

    Private Sub OnTagsRead(ByVal control As M5eControl, ByVal tags As List(Of RFIDTag))
        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.RFIDTagsReadDelegate(AddressOf OnTagsRead), control, tags)
        Else
            ' The grid is rebuilt from each batch, so it lists only the tags from the latest read.
            TagList.Rows.Clear()
            Dim selected As Boolean = False

            For Each tag As RFIDTag In tags
                Dim row As Integer = TagList.Rows.Add(tag.FullEPCHexString, tag.RSSI.ToString())

                If tag.FullEPCHexString = mSelectedTag Then
                    TagList.Rows(row).Selected = True
                    selected = True
                Else
                    TagList.Rows(row).Selected = False
                End If
            Next

            'Sort out bigger RSSI and clear selection if needed
            TagList.Sort(New RowComparer(SortOrder.Descending))

            ' If the highlighted tag wasn't in this batch, any selection left by the sort or row
            ' adds is removed.
            If selected = False Then
                TagList.ClearSelection()
            End If
        End If
    End Sub

    Private Sub ReaderTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReaderTimer.Tick
        ' Disabled first so a slow detection can't overlap the next tick. Once a reader is found
        ' the timer stays off; nothing here turns it back on.
        ReaderTimer.Enabled = False

        If M5eControl.DetectUSBReader(mReaderPort) Then
            'We found a reader. Try to connect to it
            CreateAndStartControl()
        Else
            'We didn't find a reader. Try again later
            mReaderPort = Nothing

            ReaderTimer.Enabled = True
        End If
    End Sub

    Private Sub UpdateReaderStatus(ByVal connected As Boolean)
        Dim statusMsg As String = Nothing
        If String.IsNullOrEmpty(mReaderPort) Then
            statusMsg = "Not Connected To Reader"

        Else
            statusMsg = mReaderPort & If(connected, " Connected", " Disconnected")

        End If

        ReaderStatusLabel.Text = statusMsg
        ReaderStatusLabel.ForeColor = If(connected, Color.Black, Color.White)
        ReaderStatusLabel.BackColor = If(connected, Color.LimeGreen, Color.Red)
    End Sub

    Private Sub TagList_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TagList.CellDoubleClick
        ' Only tag ID cells count. RowIndex -1 is the header row.
        If e.ColumnIndex = 0 AndAlso e.RowIndex >= 0 Then
            mSelectedTag = TagList.Rows(e.RowIndex).Cells.Item(0).Value.ToString()
        End If
    End Sub

    Private Sub TxPowerInput_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxPowerInput.ValueChanged
        If mControl IsNot Nothing Then
            ' Changes apply to a running control. With none running, the value is picked up when
            ' the control is created.
            mControl.TxPower = TxPowerInput.Value
        End If
    End Sub

    Private Sub TagList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TagList.DoubleClick
        ' Any double-click on the grid clears the highlighted tag.
        mSelectedTag = Nothing
    End Sub


End Class
