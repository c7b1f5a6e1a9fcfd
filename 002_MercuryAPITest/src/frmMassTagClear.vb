' Windows form that connects to an RFID reader by COM port name or USB serial number, runs a mass
' tag clear and lists each tag's progress. OnLoad fills the port list and restores the saved port
' and power. The Connect button configures and starts the reader manager. The manager's events
' update the labels and enable the controls, and the Mass Clear button starts or stops the clear.
' All tag events go to one list-update routine, which shares the verified counter with the Mass
' Clear button. Port and power settings are saved when the form closes.
Imports RenleTro
Imports RenleTro.RFID
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Logger

Public Class frmMassTagClear

    ''' <summary>
    ''' Reader manager behind every command on this form; WithEvents lets the Handles clauses below
    ''' attach to its events.
    ''' </summary>
    Private WithEvents mRdrMgr As New M5eControl

    ''' <summary>
    ''' Product IDs that mark a USB device in the device list as a supported reader; a device
    ''' matching either one is accepted.
    ''' </summary>
    Public Const GEMINI_UHF_PID As UInt32 = MercuryComm.FTDIUSB_PID
    Public Const M6e_DevKit_PID As UInt32 = &H403A62AUI

    ''' <summary>
    ''' Set True by the connected event and False only after a successful disconnect from the
    ''' Connect button.
    ''' </summary>
    Private mIsConnected As Boolean = False
    ''' <summary>
    ''' Number of tag reports with Verified status since the last Mass Clear start; it is reset in
    ''' btnMassClear_Click.
    ''' </summary>
    Private mTagClearCount As Integer = 0

#Region "Connect Functionality"
    ''' <summary>
    ''' Prints every attached USB device to the console and returns the serial number of a matching
    ''' reader. It returns Nothing when the count query fails, when no devices are attached, or when
    ''' none has a matching ID.
    ''' </summary>
    Private Function FindGemini() As String
        Dim numDev As UInt32 = 0
        Dim status As FTDI.FTDI.StatusCode = 0
        Dim iSerialNum As String = Nothing

        Dim statusb As Boolean = FTDI.FTDIUSBPort.GetNumberAttachedDevices(numDev, status)
        If statusb = True Then
            Console.WriteLine("Number of FTDI devices detected: " & numDev.ToString)
            Console.WriteLine("")
        Else
            Console.WriteLine("Failed to get number of FTDI devices detected.  Error: " & status.ToString & ".")
            Return Nothing
        End If

        ' A successful query that finds zero devices also ends here, so the device list is only
        ' requested when at least one device exists.
        If numDev = 0 Then
            Console.WriteLine("Failed to get number of FTDI devices detected.  Error: " & status.ToString & ".")
            Return Nothing
        End If


        ' To list out the current QT readers connected by serial number.
        ' Depending on the call from GetNumberAttachedDevices() above.  (Doing this in a static manner.)
        Dim ftdiList As List(Of FTDI.FTDI.DeviceInfo) = Nothing
        Dim retCode As FTDI.FTDI.StatusCode = 0

        If FTDI.FTDIUSBPort.GetDeviceList(ftdiList, retCode) = True Then
            If ftdiList.Count > 0 Then
                For Each devInfo As FTDI.FTDI.DeviceInfo In ftdiList
                    ' The loop keeps overwriting iSerialNum, so with several matching readers the
                    ' last one in the list is returned; every device is still printed.
                    If devInfo.ID = GEMINI_UHF_PID OrElse devInfo.ID = M6e_DevKit_PID Then iSerialNum = devInfo.SerialNumber
                    Console.WriteLine("     Flags: " & String.Format("0x{0:x}", devInfo.Flags))
                    Console.WriteLine("     Type: " & devInfo.Type.ToString)
                    Console.WriteLine("     ID: " & String.Format("0x{0:x}", devInfo.ID))
                    Console.WriteLine("     LocId: " & String.Format("0x{0:x}", devInfo.LocId))
                    Console.WriteLine("     SerialNumber: " & devInfo.SerialNumber)
                    Console.WriteLine("     Description: " & devInfo.Description)
                    Console.WriteLine("")
                Next
            End If
        End If

        Return iSerialNum
    End Function

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' The list must be filled before the saved port is looked up. FindString returns -1 when
        ' the saved name is absent, which clears any USB selection made by PopulateCOMPorts.
        PopulateCOMPorts()

        PortComboBox.SelectedIndex = PortComboBox.FindString(My.Settings.COMPort)
        ' The setting holds power times 100, so 2500 becomes 25 by integer division. Setting Value
        ' raises ValueChanged, which passes the power to the reader, and a value outside the
        ' control's range throws.
        TxPowerUpDown.Value = My.Settings.TXPower \ 100

    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        ' This reverses the load scaling, so 25 is stored as 2500.
        My.Settings.TXPower = TxPowerUpDown.Value * 100
        My.Settings.COMPort = PortComboBox.Text
        If mRdrMgr IsNot Nothing Then mRdrMgr.Shutdown()
    End Sub

    ''' <summary>
    ''' Rebuilds the list as sorted COM port names followed by the serial numbers of matching USB
    ''' readers. Each match is selected as it is added, so the last one ends up selected.
    ''' </summary>
    Private Sub PopulateCOMPorts()
        Dim ports As String() = System.IO.Ports.SerialPort.GetPortNames()

        PortComboBox.Items.Clear()
        Array.Sort(ports)
        For Each port As String In ports
            PortComboBox.Items.Add(port)
        Next

        Dim ftdiList As List(Of FTDI.FTDI.DeviceInfo) = Nothing
        Dim retCode As FTDI.FTDI.StatusCode = 0

        If FTDI.FTDIUSBPort.GetDeviceList(ftdiList, retCode) = True Then
            If ftdiList.Count > 0 Then
                For Each devInfo As FTDI.FTDI.DeviceInfo In ftdiList
                    If devInfo.ID = GEMINI_UHF_PID OrElse devInfo.ID = M6e_DevKit_PID Then PortComboBox.SelectedIndex = PortComboBox.Items.Add(devInfo.SerialNumber)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Toggles the connection: it disconnects when running (with a 2000 timeout), otherwise it
    ''' configures and starts the reader from the selected entry.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectButton.Click

        If mRdrMgr.IsRunning Then
            If mRdrMgr.ShutdownWithWait(2000) Then
                mIsConnected = False
                ConnectButton.Text = "Connect..."
                EnableDisableGUI(False)
            Else
                ReaderStatusLabel.Text = "Unable to disconnect"
            End If
        Else
            If PortComboBox.SelectedIndex = -1 Then
                MessageBox.Show("Please select a COM Port", "Interface not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            Else
                ' IsMatch looks for "COM" anywhere in the text. "COM3" goes to ComPort, while an
                ' entry without "COM", such as a USB serial number, goes to SerialNumber.
                If System.Text.RegularExpressions.Regex.IsMatch(PortComboBox.Text, "COM") Then
                    mRdrMgr.ComPort = PortComboBox.Text
                Else
                    mRdrMgr.SerialNumber = PortComboBox.Text
                End If

                mRdrMgr.Antenna = Antennas.Antenna1

                ' Start does not switch the form to its connected state; that only happens when
                ' ConnectionStatusChanged reports True.
                mRdrMgr.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' While connected, Mass Clear is available and the port list and rescan button are locked.
    ''' Disconnecting also resets the button text and the firmware label.
    ''' </summary>
    Private Sub EnableDisableGUI(ByVal aIsConnected As Boolean)
        If aIsConnected = False Then
            ConnectButton.Text = "Connect..."
            FirmwareVersionLabel.Text = ""
        End If
        MassClearButton.Enabled = aIsConnected
        PortComboBox.Enabled = Not aIsConnected
        RescanPortsButton.Enabled = Not aIsConnected
    End Sub

    Private Sub mRdrMgr_ConnectionStatusChanged(ByVal aIsConnected As Boolean) Handles mRdrMgr.ConnectionStatusChanged

        Try
            ' Reader events may arrive off the UI thread. The handler re-posts itself to the UI
            ' thread with the same arguments and returns, and the posted call then runs the body.
            ' The handlers below use the same pattern.
            If InvokeRequired Then BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf mRdrMgr_ConnectionStatusChanged), aIsConnected) : Return

            If aIsConnected = True Then
                ReaderStatusLabel.Text = "Connected"
                mIsConnected = True
                ConnectButton.Text = "Disconnect"
                EnableDisableGUI(True)
            Else
                ' A disconnect event only changes the label; the controls are reset by the Stopped
                ' state or the Connect button.
                ReaderStatusLabel.Text = "Disconnected"
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Unable to setup connected state - {0}", ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Read, verified and write-result events all go to the same row update. Only the record's
    ''' Status is shown, not the write result's success flag or error code.
    ''' </summary>
    Private Sub mRdrMgr_MassTagRead(sender As Object, aMT As TagRecord) Handles mRdrMgr.MassTagRead
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.MassTagReadDelegate(AddressOf mRdrMgr_MassTagRead), sender, aMT) : Return

            SetupMassTagReadTagListView(aMT)

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Unable to update the tag list - {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_MassTagVerified(sender As Object, aMT As TagRecord) Handles mRdrMgr.MassTagVerified
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.MassTagVerifiedDelegate(AddressOf mRdrMgr_MassTagVerified), sender, aMT) : Return

            SetupMassTagReadTagListView(aMT)

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Unable to update the tag list - {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_MassTagWriteResult(sender As Object, aMT As TagRecord, aIsSuccessful As Boolean, aExtendedErrorCode As String) Handles mRdrMgr.MassTagWriteResult
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.MassTagWriteResultDelegate(AddressOf mRdrMgr_MassTagWriteResult), sender, aMT, aIsSuccessful, aExtendedErrorCode) : Return

            SetupMassTagReadTagListView(aMT)

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Unable to update the tag list - {0}", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rows are keyed by tag TID, so the first event for a tag adds a row and later events rewrite
    ''' its status column (index 3). Row numbers start at 1, so with 4 rows the new one is numbered
    ''' 5; TopItem scrolls it into view.
    ''' </summary>
    Private Sub SetupMassTagReadTagListView(ByVal aTagRecord As TagRecord)

        Dim LVI_Index As Integer = TagListView.Items.IndexOfKey(aTagRecord.TagTID)
        Dim NewRowNum As Integer = TagListView.Items.Count + 1
        Dim tagLVI As ListViewItem
        If LVI_Index = -1 Then
            tagLVI = New ListViewItem({NewRowNum, aTagRecord.TagTID, aTagRecord.NewTag.FullEPCHexString, aTagRecord.Status.ToString})
            tagLVI.Name = aTagRecord.TagTID
            TagListView.Items.Add(tagLVI)
            TagListView.TopItem = tagLVI
        Else
            tagLVI = TagListView.Items.Item(LVI_Index)
            tagLVI.SubItems(3).Text = aTagRecord.Status.ToString '   Update tag record
        End If

        ' The count rises on every call whose record has Verified status, not once per row.
        If aTagRecord.Status = TagRecord.TagStatus.Verified Then
            mTagClearCount += 1
        End If

        CountLabel.Text = mTagClearCount.ToString
    End Sub

    Private Sub mRdrMgr_ReaderChipIdChange(ByVal sender As M5eControl, ByVal aChipId As UInt32) Handles mRdrMgr.ReaderChipIdChange
        If InvokeRequired Then BeginInvoke(New M5eControl.ReaderChipIdChangeDelegate(AddressOf mRdrMgr_ReaderChipIdChange), sender, aChipId) : Return
        ' "X4" gives uppercase hex padded to at least four digits, so 26 shows as "001A".
        ChipIdLabel.Text = aChipId.ToString("X4")
    End Sub

    Private Sub mRdrMgr_ReaderInformationChange(ByVal sender As M5eControl, ByVal aRdrInfo As ReaderInformation, ByVal aSerialNumber As String) Handles mRdrMgr.ReaderInformationChange
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.ReaderInformationChangeDelegate(AddressOf Me.mRdrMgr_ReaderInformationChange), sender, aRdrInfo, aSerialNumber) : Return

            FirmwareVersionLabel.Text = aRdrInfo.ApplicationFWVersionString
            ReaderSerialLabel.Text = aSerialNumber
            ' The power range comes from the reader once its information arrives. Narrowing the
            ' range clamps the current Value, which can raise ValueChanged and send the new power.
            TxPowerUpDown.Minimum = sender.MinTxPower_dBm
            TxPowerUpDown.Maximum = sender.MaxTxPower_dBm

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Unable to setup Reader Information from mRdrMgr_ReaderInformationChange - {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_StatusChange(ByVal sender As M5eControl, ByVal aState As M5eControl.CtrlState) Handles mRdrMgr.StatusChange
        Try
            If InvokeRequired Then BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf mRdrMgr_StatusChange), sender, aState) : Return

            ' Idle re-enables Mass Clear and restores its text, so the button recovers when a
            ' clear ends. Stopped locks the form back to the disconnected layout, and
            ' Gen2AutoInventory changes nothing.
            Select Case aState
                Case M5eControl.CtrlState.Idle
                    ReaderStatusLabel.Text = "Idle"
                    MassClearButton.Text = "Mass Clear"
                    MassClearButton.Enabled = True

                Case M5eControl.CtrlState.Faulted
                    ReaderStatusLabel.Text = "Faulted"

                Case M5eControl.CtrlState.Stopped
                    ReaderStatusLabel.Text = "Stopped"
                    EnableDisableGUI(False)

                Case M5eControl.CtrlState.ReadingTag
                    ReaderStatusLabel.Text = "Reading Tag"

                Case M5eControl.CtrlState.WritingTag
                    ReaderStatusLabel.Text = "Writing Tag"

                Case M5eControl.CtrlState.Gen2AutoInventory

                Case M5eControl.CtrlState.MassTagClear
                    ReaderStatusLabel.Text = "Mass Tag Clear"
                    MassClearButton.Text = "Stop Mass Clear"

                Case M5eControl.CtrlState.Gen2WriteEPC
                    ReaderStatusLabel.Text = "Write Tag"
            End Select

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Unable to set connected status - {0}", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' IsIdle chooses between starting and stopping. On start, the list and count are reset first
    ''' so they reflect only this run, and the unique-EPC option is passed to the reader.
    ''' </summary>
    Private Sub btnMassClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MassClearButton.Click
        If mRdrMgr.IsIdle Then
            TagListView.Items.Clear()
            '   Reset tag clear count
            CountLabel.Text = "0"
            mTagClearCount = 0
            mRdrMgr.StartMassTagClear(UniqueEpcCheckBox.Checked)
            MassClearButton.Text = "Stop Mass Clear"
        Else
            mRdrMgr.StopMassTagClearWithWait(1000)
            ' The text is set at once rather than waiting for the Idle state, which sets the same
            ' text.
            MassClearButton.Text = "Mass Clear"
        End If
    End Sub
#End Region


    Private Sub btnRescanCOMPorts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RescanPortsButton.Click
        PopulateCOMPorts()
    End Sub

    Private Sub nudTXPower_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxPowerUpDown.ValueChanged
        ' The control's value is sent unchanged, in the same units shown on the form and scaled by
        ' 100 only when saved.
        mRdrMgr.TxPower = TxPowerUpDown.Value
    End Sub

    Private Sub lblChipId_Click(sender As Object, e As EventArgs) Handles ChipIdLabel.Click
        ' Clicking the chip ID or serial label copies its text to the clipboard, replacing
        ' whatever was there.
        Clipboard.Clear()
        Clipboard.SetText(ChipIdLabel.Text)
    End Sub

    Private Sub lblReaderSN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReaderSerialLabel.Click
        Clipboard.Clear()
        Clipboard.SetText(ReaderSerialLabel.Text)
    End Sub
End Class
