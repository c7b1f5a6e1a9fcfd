Imports RenleTro.FTDI
Imports RenleTro.Logger
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic
Imports System.Text.RegularExpressions

''' <summary>
''' Reads the EPC of one tag and writes it, PC word included, onto the next tag put alone in the
''' field.
''' </summary>
Public Class frmDuplicate

    ''' <summary>
    ''' Reader events come from the control's own thread, so every handler below re-posts itself to
    ''' the UI thread. The control is shut down when the form closes.
    ''' </summary>
    Private WithEvents mRdrMgr As New M5eControl
    ''' <summary>
    ''' The EPC memory of the last tag read alone; Nothing until then.
    ''' </summary>
    Private mReadEPC As EPCMemory = Nothing

    ''' <summary>
    ''' The combo box holds COM port names first, then reader serial numbers. Because SelectedIndex
    ''' is set on each matching device, the last matching reader ends up selected; with no matching
    ''' reader, nothing is selected.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Serial ports in sorted order, then the attached readers by serial number, the last one
        ' selected.
        Dim Ports() As String = IO.Ports.SerialPort.GetPortNames()
        Array.Sort(Ports)
        PortComboBox.Items.AddRange(Ports)
        Dim Devices As List(Of FTDI.DeviceInfo) = Nothing
        Dim Status As FTDI.StatusCode = FTDI.StatusCode.OK
        If FTDIUSBPort.GetDeviceList(Devices, Status) Then
            For Each Device As FTDI.DeviceInfo In Devices
                ' Only devices whose USB product ID matches one of the two IDs known to
                ' frmInitialize are listed, so other FTDI devices never show up.
                If Device.ID = frmInitialize.GEMINI_UHF_PID OrElse Device.ID = frmInitialize.M6e_DevKit_PID Then
                    PortComboBox.SelectedIndex = PortComboBox.Items.Add(Device.SerialNumber)
                End If
            Next
        End If
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If mRdrMgr IsNot Nothing Then mRdrMgr.Shutdown()
    End Sub

    ''' <summary>
    ''' The same button both connects and disconnects. Disconnecting waits up to 2000 ms for the
    ''' control to stop and leaves the UI connected if it does not.
    ''' </summary>
    Private Sub ConnectButton_Click(sender As Object, e As EventArgs) Handles ConnectButton.Click
        If mRdrMgr.IsRunning Then
            If mRdrMgr.ShutdownWithWait(2000) Then
                ConnectButton.Text = "Connect"
                SetUIMode(False)
            Else
                ReaderStateLabel.Text = "Unable to disconnect"
            End If
        ElseIf PortComboBox.SelectedIndex = -1 Then
            MessageBox.Show("Please select a port or reader.", "No Reader Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' A port name ends in COM and digits; anything else is a reader serial number.
            If Regex.IsMatch(PortComboBox.Text, "COM[0-9]*$") Then
                mRdrMgr.ComPort = PortComboBox.Text
            Else
                mRdrMgr.SerialNumber = PortComboBox.Text
            End If
            ' Start does not report success. The UI switches to connected only when the
            ' ConnectionStatusChanged event arrives.
            mRdrMgr.Start()
        End If
    End Sub

    ''' <summary>
    ''' Duplicate needs both a live reader and an EPC read earlier. The port choice is locked while
    ''' connected, so the port cannot change under a running control.
    ''' </summary>
    Private Sub SetUIMode(ByVal Connected As Boolean)
        ReadButton.Enabled = Connected
        DuplicateButton.Enabled = Connected AndAlso mReadEPC IsNot Nothing
        PortComboBox.Enabled = Not Connected
    End Sub

    Private Sub ReadButton_Click(sender As Object, e As EventArgs) Handles ReadButton.Click
        StatusLabel.Text = "Reading..."
        ' The read runs for 500 ms, and its result arrives later through RFIDTagsRead, not from
        ' this call.
        mRdrMgr.ReadTag(500)
    End Sub

    Private Sub DuplicateButton_Click(sender As Object, e As EventArgs) Handles DuplicateButton.Click
        StatusLabel.Text = "Writing " & mReadEPC.GetHexStringFull() & "..."
        ' Disabling the button keeps a second write from starting before WriteDataResponse
        ' re-enables it.
        DuplicateButton.Enabled = False
        ' The write of the stored EPC, PC word included, is given up to 5000 ms. Its outcome comes
        ' back through WriteDataResponse.
        mRdrMgr.StartWriteTag(5000, mReadEPC)
    End Sub

    Private Sub mRdrMgr_ConnectionStatusChanged(connected As Boolean) Handles mRdrMgr.ConnectionStatusChanged
        Try
            ' Reader events come on the control's thread; each handler re-posts itself to the UI thread.
            If InvokeRequired Then BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf mRdrMgr_ConnectionStatusChanged), connected) : Return
            ReaderStateLabel.Text = If(connected, "Connected", "Not connected")
            ' The button text goes back to Connect only in StatusChange on Stopped, or after a
            ' successful disconnect.
            If connected Then ConnectButton.Text = "Disconnect"
            SetUIMode(connected)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_StatusChange(sender As M5eControl, state As M5eControl.CtrlState) Handles mRdrMgr.StatusChange
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf mRdrMgr_StatusChange), sender, state) : Return
            ReaderStateLabel.Text = state.ToString()
            If state = M5eControl.CtrlState.Stopped Then
                ConnectButton.Text = "Connect"
                SetUIMode(False)
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_RFIDTagsRead(sender As M5eControl, tags As List(Of RenleTro.RFID.ThingMagic.C1G2.RFIDTag)) Handles mRdrMgr.RFIDTagsRead
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.RFIDTagsReadDelegate(AddressOf mRdrMgr_RFIDTagsRead), sender, tags) : Return
            ' Only a read with exactly one tag replaces mReadEPC. A read with no tags or several
            ' tags keeps the earlier EPC, so Duplicate can still copy it.
            Select Case tags.Count
                Case 0
                    StatusLabel.Text = "No tag found."
                Case 1
                    mReadEPC = CType(tags(0).EPCData, EPCMemory)
                    EpcLabel.Text = mReadEPC.GetHexStringFull()
                    StatusLabel.Text = "Read. Put the tag to write alone in the field and press Duplicate."
                Case Else
                    StatusLabel.Text = String.Format("{0} tags found. Leave only the tag to copy in the field.", tags.Count)
            End Select
            ' An EPC read in an earlier connection stays usable after reconnecting, because
            ' mReadEPC is never cleared.
            DuplicateButton.Enabled = mRdrMgr.IsConnected AndAlso mReadEPC IsNot Nothing
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_WriteDataResponse(sender As M5eControl, success As Boolean, written As EPCMemory, message As String) Handles mRdrMgr.WriteDataResponse
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.WriteDataResponseDelegate(AddressOf mRdrMgr_WriteDataResponse), sender, success, written, message) : Return
            If success Then
                StatusLabel.Text = "Duplicated " & written.GetHexStringFull() & "."
            Else
                StatusLabel.Text = "Duplicate failed: " & message
            End If
            ' The button is re-enabled on failure as well as on success, so the same EPC can be
            ' written to further tags.
            DuplicateButton.Enabled = True
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

End Class
