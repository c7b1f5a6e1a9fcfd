' A Windows Forms test tool that drives one RFID reader through an M5eControl instance: it
' connects by COM port or FTDI USB serial number, runs inventories, writes EPC IDs built from the
' form, and kills a tag picked from the list. Button handlers call into mRdrMgr, and results come
' back as reader events whose handlers update the form. When an event arrives off the UI thread,
' its handler re-posts itself with BeginInvoke before touching controls. Reader buttons become
' usable only after ConnectionStatusChanged reports True, not when Start is called. Port, power,
' auto-increment and tag ID are kept in My.Settings between runs.
Imports RenleTro.FTDI
Imports RenleTro.Logger
Imports RenleTro.RFID
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2
Imports RenleTro.Utility
Imports System.Text.RegularExpressions

Partial Public Class frmInitialize

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below bind to this instance's events; the one
    ''' instance lives as long as the form and is shut down in FormClosing.
    ''' </summary>
    Private WithEvents mRdrMgr As New M5eControl
    ''' <summary>
    ''' Holds the PC-plus-padded-ID string most recently built for a write in btnWriteID_Click.
    ''' </summary>
    Private mCurrentData As String = ""
    ''' <summary>
    ''' Set True on connect and False after a successful disconnect; WriteDataResponse re-enables
    ''' WriteIdButton only while it is True.
    ''' </summary>
    Private mWritePending As Boolean = False

    ''' <summary>
    ''' Device IDs compared against FTDI.DeviceInfo.ID to recognise reader hardware among the
    ''' attached FTDI devices.
    ''' </summary>
    Public Const GEMINI_UHF_PID As UInteger = MercuryComm.FTDIUSB_PID
    Public Const M6e_DevKit_PID As UInteger = &H403A62AUI

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Prints every attached FTDI device to the console and returns the serial number of a
    ''' recognised reader. Returns Nothing when the count query fails, when no devices are attached,
    ''' or when no ID matches.
    ''' </summary>
    Private Function GetDevInfo() As String
        Dim status As FTDI.StatusCode = FTDI.StatusCode.OK
        Dim ndevs As UInteger = 0

        If False = FTDIUSBPort.GetNumberAttachedDevices(ndevs, status) Then
            Console.WriteLine("FTDIUSBPort.GetNumberAttachedDevices failed: " + status.ToString)
            Return Nothing
        Else
            Console.WriteLine("Number of attached devices = " + ndevs.ToString)
            Console.WriteLine("")
        End If

        ' A zero count is handled like a failed query, with the same console text.
        If 0 = ndevs Then
            Console.WriteLine("FTDIUSBPort.GetNumberAttachedDevices failed: " + status.ToString)
            Return Nothing
        End If

        'Get a list of the attached FTDI USB serial port devices
        Dim ftdiList As List(Of FTDI.DeviceInfo) = Nothing
        Dim retVal As String = Nothing

        If FTDIUSBPort.GetDeviceList(ftdiList, status) Then
            If ftdiList.Count > 0 Then
                For Each di As FTDI.DeviceInfo In ftdiList
                    ' Every device is printed, but only matching IDs set retVal, so with several
                    ' readers the last one in the list wins.
                    If di.ID = GEMINI_UHF_PID OrElse di.ID = M6e_DevKit_PID Then
                        retVal = di.SerialNumber
                    End If
                    Console.WriteLine("       Flags: " + String.Format("0x{0:X}", di.Flags))
                    Console.WriteLine("       Type: " + di.Type.ToString)
                    Console.WriteLine("       ID: " + String.Format("0x{0:X}", di.ID))
                    Console.WriteLine("       LocId: " + String.Format("0x{0:X}", di.LocId))
                    Console.WriteLine("       SerialNumber: " + di.SerialNumber)
                    Console.WriteLine("       Description: " + di.Description)
                    Console.WriteLine("")
                Next
            End If
        End If
        Return retVal
    End Function

#Region "Form Functions"

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Ports are listed first so FindString can locate the saved port. If the saved name is
        ' absent, FindString returns -1 and the selection from RescanComPorts is cleared.
        RescanComPorts()

        AutoIncrementCheckBox.Checked = My.Settings.AutoIncrement
        PortComboBox.SelectedIndex = PortComboBox.FindString(My.Settings.COMPort)
        ' TXPower is stored in hundredths of a dBm, and the integer division drops the fraction:
        ' 2750 becomes 27. Setting Value here also fires nudTXPower_ValueChanged before any
        ' connection.
        TxPowerInput.Value = New Decimal(My.Settings.TXPower \ 100)
        PcTextBox.Text = My.Settings.LastPC
        TagIdTextBox.Text = My.Settings.LastTagID

    End Sub

    Private Sub frmInitialize_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        My.Settings.AutoIncrement = AutoIncrementCheckBox.Checked
        ' Stored back in hundredths: a Value of 27.5 is saved as 2750.
        My.Settings.TXPower = Convert.ToUInt16(TxPowerInput.Value * 100)
        ' Saves whichever text is selected, a COM name or an FTDI serial number; btnConnect_Click
        ' tells them apart the same way.
        My.Settings.COMPort = PortComboBox.Text

        If mRdrMgr IsNot Nothing Then mRdrMgr.Shutdown()
    End Sub

    ''' <summary>
    ''' Fills the port list with the sorted system serial ports, then appends the serial number of
    ''' each recognised FTDI reader. Each appended reader becomes the selection, so the last one
    ''' found ends up selected.
    ''' </summary>
    Private Sub RescanComPorts()
        'first remove all the existing comports
        Dim portNames() As String = IO.Ports.SerialPort.GetPortNames()
        PortComboBox.Items.Clear()
        ' Array.Sort compares strings, so "COM10" sorts before "COM2".
        Array.Sort(portNames)
        For Each port As String In portNames
            PortComboBox.Items.Add(port)
        Next

        Dim devs As List(Of FTDI.DeviceInfo) = Nothing
        Dim status As FTDI.StatusCode = FTDI.StatusCode.OK

        If FTDIUSBPort.GetDeviceList(devs, status) = True Then
            For Each di As FTDI.DeviceInfo In devs
                If (di.ID = GEMINI_UHF_PID OrElse di.ID = M6e_DevKit_PID) Then
                    PortComboBox.SelectedIndex = PortComboBox.Items.Add(di.SerialNumber)
                End If
            Next
        End If
    End Sub

    Private Sub btnConnect_Click(sender As System.Object, e As System.EventArgs) Handles ConnectButton.Click

        ' The same button connects and disconnects, depending on whether the controller is
        ' running.
        If mRdrMgr.IsRunning Then

            ' The UI is reset only when ShutdownWithWait returns True within its 2000 wait;
            ' otherwise the reader stays connected and only the label changes.
            If mRdrMgr.ShutdownWithWait(2000) Then
                mWritePending = False
                ConnectButton.Text = "Connect"
                SetUIMode(False)
            Else
                ReaderStateLabel.Text = "Unable to disconnect"
            End If

        Else

            'Determine if mRdrMgr.Start() using ComPort (long) or SN (short)
            If -1 = PortComboBox.SelectedIndex Then
                ' With nothing selected the connect is abandoned and Start is not called.
                MessageBox.Show("Internal Error: Using first detected reader. Possibly nothing connected.", "No Reader Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Else
                ' The pattern is not anchored at the start, so any text ending in "COM" plus
                ' digits is used as a port. Anything else, such as an FTDI serial number, goes to
                ' SerialNumber.
                If Regex.IsMatch(PortComboBox.Text, "COM[0-9]*$") Then
                    mRdrMgr.ComPort = PortComboBox.Text
                Else
                    mRdrMgr.SerialNumber = PortComboBox.Text
                End If
            End If

            If PrcCheckBox.Checked Then
                mRdrMgr.OperatingRegion = RegionCodes.CHINA
            Else
                mRdrMgr.OperatingRegion = RegionCodes.NORTHAMERICA
            End If

            mRdrMgr.Antenna = Antennas.Antenna1

            ' Buttons are not enabled here; that waits for ConnectionStatusChanged(True).
            mRdrMgr.Start()
        End If

    End Sub

    ''' <summary>
    ''' True enables the reader actions and locks port selection. False does the reverse and also
    ''' resets the connect caption and firmware label.
    ''' </summary>
    Private Sub SetUIMode(state As Boolean)
        If False = state Then
            ConnectButton.Text = "Connect"
            FirmwareVersionLabel.Text = ""
        End If
        InventoryButton.Enabled = state
        WriteIdButton.Enabled = state
        KillSelectedTagButton.Enabled = state
        PortComboBox.Enabled = Not state
        RescanPortsButton.Enabled = Not state
    End Sub

    Private Sub mRdrMgr_ConnectionStatusChanged(connectionStatus As Boolean) Handles mRdrMgr.ConnectionStatusChanged
        Try
            ' The same handler is queued on the UI thread with identical arguments and returns at
            ' once; the queued call finds InvokeRequired False and takes the Else branch.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf mRdrMgr_ConnectionStatusChanged), connectionStatus)
            Else
                If connectionStatus Then
                    ReaderStateLabel.Text = "Connected"
                    mWritePending = True
                    ConnectButton.Text = "Disconnect"
                    SetUIMode(True)
                Else
                    ' A lost connection only changes the label; buttons keep their current state.
                    ReaderStateLabel.Text = "Lost Connection"
                End If
            End If
        Catch ex As Exception
            ' Exceptions are only logged with their message, so the form keeps running.
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_KillTagResponse(sender As Object, data() As UInt16, Success As Boolean, Message As String) Handles mRdrMgr.KillTagResponse
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.KillTagResponseDelegate(AddressOf mRdrMgr_KillTagResponse), sender, data, Success, Message)
            Else
                If Success Then
                    StatusLabel.Text = "Kill Tag Successful"
                Else
                    StatusLabel.Text = Message
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_ReaderChipIdChange(readerMgr As M5eControl, chipId As UInteger) Handles mRdrMgr.ReaderChipIdChange
        ' Unlike the other handlers, this one has no Try, so an exception here is not logged.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.ReaderChipIdChangeDelegate(AddressOf mRdrMgr_ReaderChipIdChange), readerMgr, chipId)
        Else
            ' "X4" gives at least four uppercase hex digits, so a chipId of 26 shows as "001A".
            ChipIdLabel.Text = chipId.ToString("X4")
        End If
    End Sub

    Private Sub mRdrMgr_ReaderInformationChange(readerMgr As M5eControl, ReaderInfo As ReaderInformation, serialNumber As String) Handles mRdrMgr.ReaderInformationChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ReaderInformationChangeDelegate(AddressOf mRdrMgr_ReaderInformationChange), readerMgr, ReaderInfo, serialNumber)
            Else
                FirmwareVersionLabel.Text = ReaderInfo.ApplicationFWVersionString
                ReaderSnLabel.Text = serialNumber
                ' The power range comes from the reader. Narrowing Minimum or Maximum can move
                ' Value, which fires ValueChanged and sends the adjusted power to the reader.
                TxPowerInput.Minimum = New Decimal(readerMgr.MinTxPower_dBm)
                TxPowerInput.Maximum = New Decimal(readerMgr.MaxTxPower_dBm)
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_RFIDTagsRead(readerMgr As M5eControl, tags As List(Of RFIDTag)) Handles mRdrMgr.RFIDTagsRead

        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.RFIDTagsReadDelegate(AddressOf mRdrMgr_RFIDTagsRead), readerMgr, tags)
            Else
                ' Each event replaces the whole list, numbering lines from 1.
                TagList.Items.Clear()
                Dim TagCount As Integer = 1
                StatusLabel.Text = "Tags Discovered: " + tags.Count.ToString
                For Each tag As RFIDTag In tags
                    If tag.TagDataLength > 0 Then
                        TagList.Items.Add(String.Format("{0}: {1}  Antenna: {2}  RSSI: {3}    DATA: {4}", TagCount, tag.FullEPCHexString, tag.Antenna.ToString, tag.RSSI.ToString, tag.TagDataHexString))
                    Else
                        ' The line starts "n: EPC  Antenna:", so splitting on single spaces puts
                        ' the EPC hex at index 1; btnKillSelectedTag_Click depends on this layout.
                        TagList.Items.Add(String.Format("{0}: {1}  Antenna: {2}  RSSI: {3}", TagCount, tag.FullEPCHexString, tag.Antenna.ToString, tag.RSSI.ToString))
                    End If
                    TagCount = TagCount + 1
                Next
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_StatusChange(readerMgr As M5eControl, state As M5eControl.CtrlState) Handles mRdrMgr.StatusChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf mRdrMgr_StatusChange), readerMgr, state)
            Else
                ' Idle restores the Inventory caption and re-enables writing. Gen2AutoInventory
                ' turns the caption into "Stop". Stopped disables the reader controls through
                ' SetUIMode(False).
                Select Case state
                    Case M5eControl.CtrlState.Idle
                        ReaderStateLabel.Text = "Idle"
                        InventoryButton.Text = "Inventory"
                        WriteIdButton.Enabled = True

                    Case M5eControl.CtrlState.Faulted
                        ReaderStateLabel.Text = "Faulted"

                    Case M5eControl.CtrlState.Stopped
                        ReaderStateLabel.Text = "Reader Stopped"
                        SetUIMode(False)

                    Case M5eControl.CtrlState.ReadingTag
                        ReaderStateLabel.Text = "Reading Tag"
                    Case M5eControl.CtrlState.WritingTag
                        ReaderStateLabel.Text = "Writing Tag"
                    Case M5eControl.CtrlState.Gen2AutoInventory
                        ReaderStateLabel.Text = "Gen2 Auto"
                        InventoryButton.Text = "Stop"
                    Case M5eControl.CtrlState.Gen2WriteEPC
                        ReaderStateLabel.Text = "WriteEPC"
                End Select
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.EXCEPT, "Exception for {0}", ex.Message)
        End Try
    End Sub

#End Region

#Region "Reader Functions"

    Private Sub btnInventory_Click(sender As System.Object, e As System.EventArgs) Handles InventoryButton.Click
        ' One button toggles. It starts a read when the controller is idle and otherwise asks it
        ' to stop, waiting up to 1500.
        If (mRdrMgr.IsIdle) Then
            mRdrMgr.StartReadTag(-1)
        Else
            mRdrMgr.StopReadTagWithWait(1500)
        End If
    End Sub

    Private Sub btnInventoryWTID_Click(sender As System.Object, e As System.EventArgs) Handles InventoryWithTidButton.Click
        If (mRdrMgr.IsIdle) Then
            ' Same toggle as btnInventory_Click, but it starts a read that includes TID.
            mRdrMgr.StartReadWithTID(-1)
        Else
            mRdrMgr.StopReadTagWithWait(1500)
        End If
    End Sub

    Private Sub btnWriteID_Click(sender As System.Object, e As System.EventArgs) Handles WriteIdButton.Click

        ' Each word is four hex characters, so the ID is padded to 24 characters (96-bit) or 32
        ' characters (128-bit).
        Dim WordCount As Integer = 6
        Dim PC As String = PcTextBox.Text.Replace("-", "")

        If Use128BitCheckBox.Checked Then
            WordCount = 8
        End If

        'Set the TagId to the PC and then the value in the form
        mCurrentData = TagIdTextBox.Text.Replace("-", "").PadRight(WordCount * 4, "0"c)
        ' Dashes are removed and trailing zeros are added, but longer input is not cut. Example:
        ' PC "3000" and ID "000AE61AC0" give "3000.0000.000AE61AC000000000000000".
        mCurrentData = PC & ".0000." & mCurrentData
        Dim MyTag As EPCMemory = EPCMemory.ParseHex(mCurrentData)
        If mRdrMgr IsNot Nothing Then
            ' The button is not disabled here; WriteDataResponse re-enables it when the result
            ' arrives.
            mRdrMgr.StartWriteTag(5000, MyTag)
        End If

    End Sub

    'value = Write Result (Success/Fail)
    Private Sub mRdrMgr_WriteDataResponse(readerMgr As M5eControl, value As Boolean, data As EPCMemory, message As String) Handles mRdrMgr.WriteDataResponse
        If Me.InvokeRequired Then
            Me.BeginInvoke(New M5eControl.WriteDataResponseDelegate(AddressOf mRdrMgr_WriteDataResponse), readerMgr, value, data, message)
        Else
            ' While disconnected, a late response does not re-enable writing.
            If mWritePending Then
                WriteIdButton.Enabled = True
            End If
            If value Then
                ' Changing these colours fires BackColorChanged and starts BackColorTimer. Setting
                ' StatusLabel.Text starts StatusTimer, so both revert on their own.
                TagIdTextBox.BackColor = Color.Green
                TagIdTextBox.ForeColor = Color.White
                StatusLabel.Text = "Write Successful"
                If AutoIncrementCheckBox.Checked Then
                    ' Auto-increment follows only a successful write, so the same ID is kept for a
                    ' retry after a failure.
                    btnIncrement_Click(Me, Nothing)
                End If
            Else
                TagIdTextBox.BackColor = Color.Red
                TagIdTextBox.ForeColor = Color.White
                StatusLabel.Text = "Write failed: " + message
            End If
        End If
    End Sub

    Private Sub btnIncrement_Click(sender As System.Object, e As System.EventArgs) Handles IncrementButton.Click
        Dim Incrementing As String = TagIdTextBox.Text.Replace("-", "")

        ' An empty box is seeded with a fixed starting ID before incrementing.
        If (Incrementing.Length = 0) Then
            Incrementing = "000AE61AC0000000000021"
        End If

        ' The hex text is turned into bytes, one is added, and it comes back as uppercase hex
        ' without separators: "...0021" becomes "...0022" and "...00FF" becomes "...0100".
        TagIdTextBox.Text = AddOneAndReturnArray(Incrementing, 0)

        ' The tag ID is saved here on every increment, not in frmInitialize_FormClosing.
        My.Settings.LastTagID = TagIdTextBox.Text
    End Sub

    Private Sub StatusLabel_TextChanged(sender As System.Object, e As System.EventArgs) Handles StatusLabel.TextChanged
        ' Any change to the status text restarts the clearing timer, so each message stays up for
        ' one timer interval.
        StatusTimer.Enabled = True
    End Sub

    Private Sub StatusTimer_Tick(sender As System.Object, e As System.EventArgs) Handles StatusTimer.Tick
        StatusTimer.Enabled = False
        StatusLabel.Text = Nothing
        StatusLabel.BackColor = Color.Transparent
    End Sub

    Private Sub txtTagID_BackColorChanged(sender As System.Object, e As System.EventArgs) Handles TagIdTextBox.BackColorChanged
        ' White is excluded so the reset in BackColorTimer_Tick does not restart the timer.
        If TagIdTextBox.BackColor <> Color.White Then
            BackColorTimer.Enabled = True
        End If
    End Sub

    Private Sub BackColorTimer_Tick(sender As System.Object, e As System.EventArgs) Handles BackColorTimer.Tick
        BackColorTimer.Enabled = False
        TagIdTextBox.BackColor = Color.White
        TagIdTextBox.ForeColor = Color.Black
    End Sub

    Private Sub nudTXPower_ValueChanged(sender As System.Object, e As System.EventArgs) Handles TxPowerInput.ValueChanged
        ' Runs on every change, including programmatic ones at load and from range adjustments, so
        ' the reader gets dBm as a Double.
        mRdrMgr.TxPower = Convert.ToDouble(TxPowerInput.Value)
    End Sub

    Private Sub cbAutoIncrement_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles AutoIncrementCheckBox.CheckedChanged
        ' Saved immediately, and again in frmInitialize_FormClosing.
        My.Settings.AutoIncrement = AutoIncrementCheckBox.Checked
    End Sub

#End Region

#Region "Debug Functions"

    Private Sub btnRescanCOMPorts_Click(sender As System.Object, e As System.EventArgs) Handles RescanPortsButton.Click
        RescanComPorts()
    End Sub

#End Region

    ''' <summary>
    ''' Adds one to the bytes read as a big-endian number, changing the array in place. The carry
    ''' moves from the last byte toward the front and stops at index 4, so bytes 0 to 3 never
    ''' change.
    ''' </summary>
    Private Function AddOneAndReturnArray(ByVal val() As Byte, ByVal Index As Integer) As Byte()
        If (val Is Nothing) Then
            Return Nothing
        End If

        Dim x As Integer = val.Length

        ' Returns Nothing when Index is past the end, which includes any Index on an empty array.
        If (Index >= x) Then
            Return Nothing
        End If

        ' Arrays of five bytes or fewer are returned unchanged. If every byte from index 4 on is
        ' 255, they all wrap to zero and the carry is dropped. With Index 0, as passed by
        ' btnIncrement_Click, the check below can never be met.
        For i As Integer = x - 1 To 4 Step -1

            If i = (Index - 1) Then
                Return Nothing
            End If

            If val(i) = 255 Then
                ' Example: [.., 0x12, 0xFF] becomes [.., 0x13, 0x00].
                val(i) = &H0
            Else
                val(i) += 1
                Exit For
            End If
        Next

        Return val

    End Function

    Private Function AddOneAndReturnArray(ByVal val As String, ByVal Index As Integer) As String
        ' Wraps the byte version: hex text goes in, and each byte comes out as two uppercase hex
        ' digits with no separator.
        Return ArrayEx.AsString(Of Byte)(AddOneAndReturnArray(Misc.HexStringToByteArray(val), Index), "X2", "")
    End Function

    Private Sub btnRescan_Click(sender As System.Object, e As System.EventArgs) Handles RescanButton.Click
        Dim status As FTDI.StatusCode = FTDI.StatusCode.GEN_UNKNOWN_ERROR
        ' The label shows whatever status code Rescan leaves in status.
        FTDIUSBPort.Rescan(status)
        ReaderStatus.Text = "Rescan:" & status.ToString
    End Sub

    Private Sub btnReload_Click(sender As System.Object, e As System.EventArgs) Handles ReloadButton.Click
        Dim status As FTDI.StatusCode = FTDI.StatusCode.GEN_UNKNOWN_ERROR
        ' Reload is given only GEMINI_UHF_PID, not M6e_DevKit_PID.
        FTDIUSBPort.Reload(GEMINI_UHF_PID, status)
        ReaderStatus.Text = "Reload:" & status.ToString
    End Sub

    Private Sub lblChipId_Click(sender As Object, e As EventArgs) Handles ChipIdLabel.Click
        ' Clicking the label copies its text to the clipboard.
        Clipboard.Clear()
        Clipboard.SetText(ChipIdLabel.Text)
    End Sub

    Private Sub lblReaderSN_Click(sender As Object, e As EventArgs) Handles ReaderSnLabel.Click
        Clipboard.Clear()
        Clipboard.SetText(ReaderSnLabel.Text)
    End Sub

    Private Sub lstTagList_DoubleClick(sender As Object, e As EventArgs) Handles TagList.DoubleClick
        Clipboard.Clear()
        ' When nothing is selected, SelectedItem is Nothing; the empty Catch absorbs that failure
        ' after the clipboard has already been cleared.
        Try
            Clipboard.SetText(
            TagList.SelectedItem.ToString
            )
        Catch ex As Exception
        End Try

    End Sub

    Private Sub cb128bit_CheckedChanged(sender As Object, e As EventArgs) Handles Use128BitCheckBox.CheckedChanged
        ' Under Mono a new mask empties Text, so the ID is put back after it.
        Dim TagId As String = TagIdTextBox.Text
        If Use128BitCheckBox.Checked Then
            ' Each "A" accepts one alphanumeric character: 32 positions for 128-bit IDs and 24 for
            ' 96-bit, matching the padding in btnWriteID_Click.
            TagIdTextBox.Mask = "AAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAA"
        Else
            TagIdTextBox.Mask = "AAAAAAAAAAAAAAAAAAAAAAAA"
        End If
        TagIdTextBox.Text = TagId
    End Sub

    Private Sub btnReadTag_Click(sender As Object, e As EventArgs) Handles ReadTagButton.Click
        ' Same start/stop toggle and arguments as btnInventory_Click.
        If (mRdrMgr.IsIdle) Then
            mRdrMgr.StartReadTag(-1)
        Else
            mRdrMgr.StopReadTagWithWait(1500)
        End If
    End Sub

    Private Sub btnKillSelectedTag_Click(sender As Object, e As EventArgs) Handles KillSelectedTagButton.Click
        If TagList.Items.Count > 0 Then
            If TagList.SelectedIndex > -1 Then
                Dim lineitem As String = TagList.SelectedItem.ToString
                ' Line "3: E2003412...  Antenna: 1 ..." splits so bits(1) is the EPC hex, given
                ' the format written in mRdrMgr_RFIDTagsRead. The kill uses a 1000 timeout.
                Dim bits() As String = lineitem.Split(" "c)
                mRdrMgr.StartKillTag(1000, bits(1))
            End If
        End If
    End Sub

End Class
