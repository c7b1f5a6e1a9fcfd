Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Logger
Imports RenleTro.Utility
Imports RenleTro.FTDI
Imports RenleTro.Communications

Public Class Form1

	''' <summary>
	''' Created on the first connection attempt and reused afterwards. Until then it is Nothing, so
	''' handlers outside the tag group box check for Nothing first.
	''' </summary>
	Private ReaderSingleton As MercuryComm
	Protected Const KillPass As UInt32 = &HDEADC0DEUI
	Dim ID As String = ""

#Region " Boilerplate for connecting as Hummingbird "

	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

		MyBase.OnLoad(e)
		' Clearing first leaves the verbose debug logger as the only sink, so reopening the form
		' does not add a second one.
		AppLogger.Clear()
		AppLogger.Add(New DebugLogger(LogLevel.Verbose))

		Me.Text = String.Format("RG900LP Flash Programmer v{0}", My.Application.Info.Version.ToString)

		UpdateComPorts()

	End Sub

	Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)

		MyBase.OnFormClosing(e)
		' Returning the module to its bootloader on close means the next session finds it at 9600
		' baud.
		ForceBootloader()

	End Sub

	''' <summary>
	''' Errors are swallowed so closing or disconnecting never fails when the port has already gone
	''' away. The bootloader result is not used.
	''' </summary>
	Private Sub ForceBootloader()

		Try
			If Not ReaderSingleton Is Nothing Then
				ReaderSingleton.StartBootloader()
				ReaderSingleton.Disconnect()
			End If
		Catch ex As Exception
			'swallow this
		End Try

	End Sub

	Private Function AttemptConnection(ByVal port As String) As Boolean

		Dim success As Boolean = False

		Try
			If ReaderSingleton Is Nothing Then
				ReaderSingleton = New MercuryComm
			End If

			' 9600 is tried first because an answer at that rate is taken as bootloader mode. Any
			' other rate means the application is running.
			Dim rates As New List(Of Integer)(New Integer() {9600, 115200, 38400, 57600, 19200, 230400, 460800})

			For Each rate As Integer In rates
				'preflight serial port detection routine
				If TryConnectPort(port, rate) Then
					' An application found at a higher rate is moved to 9600 and reset into the
					' bootloader, then reconnected at 9600. Skipping the reset would leave the
					' module at a rate the later steps do not use.
					If rate = 9600 Then
						'found in bl mode, connect now successful if this is also the desired rate
						Exit For
					End If
					'found the application, just re-run the baudrate shift to 9600
					ReaderSingleton.SetBaudRate(9600)
					'reset reader quickly
					ForceBootloader()
					'connect to the port now that we know which mode we are in
					success = TryConnectPort(port, 9600)
					Exit For
				End If
			Next

			' The port's connection state, not the last probe result, decides whether the firmware
			' steps run.
			success = ReaderSingleton.IsConnected

			'is we have success on finding the device then issue the FW update command
			'following code is the logic to run a FW update
			If success Then
				success = ReaderSingleton.StartBootloader
				' Only the BootFirmware result carries forward, so the settings below are sent
				' only once the application firmware has started.
				success = ReaderSingleton.BootFirmware()
			End If

			' Each setting runs only if every earlier one succeeded, and the first failure skips
			' the rest.
			If success Then success = ReaderSingleton.SetCurrentTagProtocol(ApplicationProtocol.Gen2)				'iso18000-6c
			If success Then success = ReaderSingleton.SetCurrentRegion(RegionCodes.NorthAmerica)
			' Power is given in hundredths of a dBm, so 1500 is 15.00 dBm.
			If success Then success = ReaderSingleton.SetReadTxPower(1500)					'15dBm
			If success Then success = ReaderSingleton.SetWriteTxPower(2300)					'23dBm
			If success Then success = ReaderSingleton.SetSingleTagAntennaPort(Antennas.Antenna1, Antennas.Antenna1)
			If success Then success = ReaderSingleton.SetMultiTagAntennaPort(Antennas.Antenna1, Antennas.Antenna1)
			If success Then success = ReaderSingleton.SetReaderConfiguration(ReaderConfigCode.EnableAutonomousRead, CByte(1))
			If success Then success = ReaderSingleton.SetReaderConfiguration(ReaderConfigCode.EnableTagBuffer, CByte(1))

		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Error, "Connectivity Exception: {0}", ex.Message)
		End Try

		Return success

	End Function

	Private Function TryConnectPort(ByVal port As String, ByVal rate As Integer) As Boolean

		' A name the system lists as a serial port is opened as one. Anything else is treated as an
		' FTDI serial number and opened at 8 data bits, no parity, 1 stop bit.
		If System.IO.Ports.SerialPort.GetPortNames().Contains(PortComboBox.Text) Then
			'set baud rate, because Connect(string) doesn't accept rates in the string
			ReaderSingleton.BaudRate = rate
			ReaderSingleton.Connect(PortComboBox.Text)
		Else
			Dim FTDIConn As New FTDIUSBConnection(PortComboBox.Text, _
				rate, _
				FTDI.Data_Bits.BITS_8, _
				FTDI.Parity.NONE, _
				FTDI.Stop_Bits.STOP_BITS_1)
			ReaderSingleton.Connect(FTDIConn)
		End If

		'store the success case
		Return ReaderSingleton.IsConnected

	End Function

	Private Sub UpdateComPorts()

		'List available serial ports
		Dim ports As String() = System.IO.Ports.SerialPort.GetPortNames()
		PortComboBox.Items.Clear()
		Array.Sort(ports, New PortSorter)
		For Each port As String In ports
			PortComboBox.Items.Add(port)
		Next
		'get FTDI devices
		Dim deviceList As List(Of FTDI.DeviceInfo) = Nothing
		Dim status As FTDI.StatusCode = FTDI.StatusCode.OK
		If FTDIUSBPort.GetDeviceList(deviceList, status) Then
			For Each info As FTDI.DeviceInfo In deviceList
				' Only FTDI devices with this ID are listed. Each match becomes the selection, so
				' the last one wins.
				If info.ID = MercuryComm.FTDIUSB_PID Then
					PortComboBox.SelectedIndex = PortComboBox.Items.Add(info.SerialNumber)
				End If
			Next
		End If

	End Sub

	Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectButton.Click

		If Not ReaderSingleton Is Nothing AndAlso ReaderSingleton.IsConnected Then
			Me.TagReadGroupBox.Enabled = False
			ForceBootloader()
			ConnectButton.Text = "Connect"
			ReaderStatusLabel.Text = "NOT CONNECTED"
			UpdateVersionInformation()
			PortComboBox.Enabled = True
			WriteIdButton.Enabled = False
		Else
			If AttemptConnection(PortComboBox.Text) Then
				' The tag controls, including the list and its kill menu, stay disabled until a
				' connection succeeds. This is why the read handlers skip the Nothing check.
				Me.TagReadGroupBox.Enabled = True
				ReaderStatusLabel.Text = String.Format("CONNECTED - {0}", PortComboBox.Text)
				ConnectButton.Text = "Disconnect"
				UpdateVersionInformation()
				PortComboBox.Enabled = False
				WriteIdButton.Enabled = True
			Else
				' A port that opened but failed a later setup step is closed again.
				ForceBootloader()
			End If
		End If
	End Sub

	Private Sub UpdateVersionInformation()

		Me.SupportedProtocolsLabel.Text = ReaderSingleton.SupportedProtocols
		Me.HardwareVersionLabel.Text = ReaderSingleton.HardwareVersion
		Me.ApplicationFirmwareDateLabel.Text = ReaderSingleton.ApplicationFWDate
		Me.FirmwareVersionLabel.Text = ReaderSingleton.ApplicationFWVersion
		Me.BootLoaderVersionLabel.Text = ReaderSingleton.BootLoaderVersion

	End Sub

	Private Sub btnReadMultiple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadMultipleButton.Click

		Dim nTags As Byte = 0
		Me.TagCountLabel.Text = "?"
		If ReaderSingleton.ReadTagMultiple(500, nTags) Then
			Me.TagCountLabel.Text = nTags.ToString
		End If

	End Sub

	Private Sub btnGetTags_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetTagsButton.Click

		Dim tags As List(Of C1G2.RFIDTag) = Nothing

		Me.TagListView.Items.Clear()
		If ReaderSingleton.GetTagsInBuffer(MetaDataFlags.AllMetaData, tags) Then
			For Each tag As C1G2.RFIDTag In tags
				Dim item As New ListViewItem(New String() {tag.ToString, tag.ReadCount.ToString, tag.RSSI.ToString})
				' The key is the EPC hex string, which the kill handler turns back into the select
				' filter.
				item.Name = tag.EPCHexString
				Me.TagListView.Items.Add(item)
			Next
		End If

	End Sub

	Private Sub btnClearTagBuffer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearTagBufferButton.Click

		ReaderSingleton.ClearTagBuffer()

	End Sub

	Private Sub btnWriteID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WriteIdButton.Click

		' get value of ID txtbox to assign without separators
		ID = New String(Me.TagIdTextBox.Text.Where(AddressOf Uri.IsHexDigit).ToArray()).PadRight(24, "0"c)

		' convert to UInt16 array
		Dim reader As New ByteReader(Misc.HexStringToByteArray(ID))
		' Six 16-bit words are written from word 0 of the EPC bank. Input shorter than 24 hex
		' digits is right-padded with "0" first.
		Dim buf() As UInt16 = reader.ReadUInt16Array(6)

		If Not ReaderSingleton Is Nothing Then
			If ReaderSingleton.C1G2WriteMemoryBank(2, C1G2.MemoryBank.EPCMemory, 0, buf) Then
				Me.TagIdTextBox.BackColor = Drawing.Color.Green
				Me.TagIdTextBox.ForeColor = Drawing.Color.White
			Else
				Me.TagIdTextBox.BackColor = Drawing.Color.Red
				Me.TagIdTextBox.ForeColor = Drawing.Color.White
			End If

		End If

	End Sub

	Private Sub btnReadTID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadTidButton.Click

		Dim nTags As Byte = 0
		Me.TagCountLabel.Text = "?"
		If ReaderSingleton.ReadTagMultipleWithData(AntennaSelection.CONFIGURED_ANTENNA, C1G2.MemoryBank.TIDMemory, 0, 4, 500, nTags) Then
			Me.TagCountLabel.Text = nTags.ToString
		End If

	End Sub

	Private Sub btnReadTagSingle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadSingleTagButton.Click

		Dim tag As C1G2.RFIDTag = Nothing

		Me.TagListView.Items.Clear()
		If ReaderSingleton.ReadTagSingle(tag, MetaDataFlags.None, 500) Then
			Dim item As New ListViewItem(tag.ToString)
			item.Name = tag.EPCHexString
			Me.TagListView.Items.Add(item)
		End If


	End Sub

	Private Sub KillTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KillTagMenuItem.Click

		' Runs only when exactly one tag is selected.
		If 1 <> TagListView.SelectedIndices.Count Then Exit Sub

		Dim EPC As String = Me.TagListView.SelectedItems(0).Name
		Dim idBytes() As Byte = Misc.HexStringToByteArray(EPC)
		' The filter matches 96 EPC bits from bit 20h, where the EPC starts, so only the selected
		' tag is addressed.
		Dim filter As New SelectFilter(SelectContents.ByEPCMemoryBank, False, False, &H20, 96, idBytes)

		' KillPass goes into the kill password words first; the kill is attempted only if this
		' reserved-bank write succeeds.
		Dim killPassword() As UInt16 = {CUShort(KillPass >> 16), CUShort(KillPass And &HFFFFUI)}
		If ReaderSingleton.C1G2WriteMemoryBank(0, C1G2.MemoryBank.Reserved, 0, filter, killPassword, 500) Then
			If ReaderSingleton.C1G2KillTag(KillPass, filter) Then
				AppLogger.LogMsg(LogLevel.Debug, "Tag Killed")
			Else
				AppLogger.LogMsg(LogLevel.Debug, "Kill Failed with code {0}\tMessage {1}", ReaderSingleton.LastStatusCode, ReaderSingleton.LastStatusMessage)
			End If
		Else
			AppLogger.LogMsg(LogLevel.Debug, "Kill Password Programming Failed with code {0}\tMessage {1}", ReaderSingleton.LastStatusCode, ReaderSingleton.LastStatusMessage)
		End If

	End Sub

#End Region

End Class
