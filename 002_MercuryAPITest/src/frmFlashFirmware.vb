' Finds a USB reader by FTDI product ID, starts it, checks its application firmware against a
' minimum version for its hardware family, and can flash a bundled firmware image. A timer polls
' the FTDI device list until a device with either of the two product IDs appears; InitUsbReader
' then starts mRdrMgr with that device's serial number. The rest of the flow arrives as mRdrMgr
' events, which are marshalled onto the UI thread. ReaderInformationChange records the hardware
' version, which later picks the image to flash, and enables the flash button when the installed
' firmware is older than the minimum.
Imports System.IO
Imports RenleTro.FTDI
Imports RenleTro.Logger
Imports RenleTro.RFID.ThingMagic

Public Class frmFlashFirmware

#Region "Fields"

    ''' <summary>
    ''' Product IDs that identify a supported reader. Both the timer scan and InitWithExistingM6e
    ''' test each device against these two values.
    ''' </summary>
    Public Const GEMINI_UHF_PID As UInt32 = MercuryComm.FTDIUSB_PID
    Public Const M6e_DevKit_PID As UInt32 = &H403A62AUI

    Dim WithEvents mRdrMgr As New M5eControl
    Dim mInited As Boolean = False
    ''' <summary>
    ''' Minimum firmware for each hardware family. Module and Devkit share the first value; the
    ''' reader's version is compared against the one matching its hardware.
    ''' </summary>
    Private ReadOnly mMinMSR1Version As New Version(1, 7, 5, 3)
    Private ReadOnly mMinNanoVersion As New Version(1, 9, 0, 27)
    Private ReadOnly mMinMicroVersion As New Version(1, 11, 2, 5)
    ''' <summary>
    ''' Stays Unknown until reader information arrives. While it is Unknown, the flash click matches
    ''' no image and does nothing.
    ''' </summary>
    Dim mHwVersion As HardwareVersions = HardwareVersions.Unknown

#End Region

    ''' <summary>
    ''' Lists every FTDI device to the console and returns the serial number of a device with one of
    ''' the two product IDs. If several match, the loop overwrites the result, so the last match
    ''' wins. It returns Nothing if the count call fails, if no devices are attached, or if none
    ''' match.
    ''' </summary>
    Private Function InitWithExistingM6e() As String
        Dim iNumAttachedDevices As UInt32 = 0
        Dim strSerialNumber As String = Nothing
        Dim iStat As FTDI.StatusCode = FTDI.StatusCode.OK

        If FTDIUSBPort.GetNumberAttachedDevices(iNumAttachedDevices, iStat) Then
            Console.WriteLine(My.Resources.NumberOfFTDIDevicesFound + iNumAttachedDevices.ToString())
            Console.WriteLine("")
        Else
            Console.WriteLine(My.Resources.GetNumberAttachedDevicesFailed + iStat.ToString + My.Resources.ExitingApplication)
            Return Nothing
        End If
        ' The count call can succeed and still report zero devices, so this separate check is
        ' needed before reading the list.
        If (iNumAttachedDevices = 0) Then
            Console.WriteLine(My.Resources.GetNumberAttachedDevicesFailed + iStat.ToString + My.Resources.ExitingApplication)
            Return Nothing
        End If

        ' we got at least one FTDI device. If we can find the serial number for a Gemini
        ' use it here. Otherwise leave the serial number as nothing


        Dim FTDIDevices As List(Of FTDI.DeviceInfo) = Nothing

        iStat = FTDI.StatusCode.OK
        If FTDIUSBPort.GetDeviceList(FTDIDevices, iStat) Then
            If FTDIDevices.Count > 0 Then
                For Each device As FTDI.DeviceInfo In FTDIDevices
                    If device.ID = GEMINI_UHF_PID OrElse device.ID = M6e_DevKit_PID Then
                        strSerialNumber = device.SerialNumber
                    End If
                    Console.WriteLine(String.Concat(My.Resources.StatusColon, String.Format(My.Resources.HexFormatSpecifierForFTDI, device.Flags)))
                    Console.WriteLine(String.Concat(My.Resources.TypeWith2Spaces, device.Type.ToString))
                    Console.WriteLine(String.Concat(My.Resources.IDColon4Spaces, String.Format(My.Resources.HexFormatSpecifierForFTDI, device.ID)))
                    Console.WriteLine(String.Concat(My.Resources.LocID2Spaces, String.Format(My.Resources.HexFormatSpecifierForFTDI, device.LocId)))
                    Console.WriteLine(String.Concat(My.Resources.SerialNumberWith3Spaces, device.SerialNumber))
                    Console.WriteLine(String.Concat(My.Resources.DescriptionWith2Spaces, device.Description))
                    Console.WriteLine("")
                Next
            End If
        End If
        Return strSerialNumber
    End Function

#Region "Form Methods"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        '// update this label with any status changes
        StatusLabel.Text = My.Resources.SearchingForAFTDIDevice
        FirmwareStatus.Text = My.Resources.NA

        ' Clearing first means only the debug-level file logger added here receives messages.
        AppLogger.Clear()
        AppLogger.Add(New FileLogger(LogLevel.Debug))

        AppLogger.LogMsg(LogLevel.Debug, My.Resources.FrmLoadingWithVersionLOG + My.Application.Info.Version.ToString)

        ' The first search runs 1.25 seconds after loading, not inside OnLoad itself.
        FindReaderTimer.Interval = 1250
        FindReaderTimer.Enabled = True

    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If (Not mRdrMgr Is Nothing) Then
            mRdrMgr.Shutdown()
        End If

    End Sub

    Private Sub tmrFindReader_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindReaderTimer.Tick
        ' The timer is disabled while the device list is read, so a slow scan cannot overlap the
        ' next tick. It is re-enabled only if nothing matched, which keeps polling every 1250 ms
        ' until a reader is found.
        FindReaderTimer.Enabled = False

        AppLogger.LogMsg(LogLevel.Debug, My.Resources.TmrDingGettingListOfFTDIDevices)
        Dim FTDIDevices As List(Of FTDI.DeviceInfo) = Nothing
        Dim foundDev As Boolean = False

        Dim iStat As FTDI.StatusCode = FTDI.StatusCode.OK
        If FTDIUSBPort.GetDeviceList(FTDIDevices, iStat) Then
            For Each device As FTDI.DeviceInfo In FTDIDevices
                If device.ID = GEMINI_UHF_PID OrElse device.ID = M6e_DevKit_PID Then
                    ' Only the first matching device is started.
                    InitUsbReader(device.SerialNumber)
                    foundDev = True
                    Exit For
                End If
            Next
        End If

        AppLogger.LogMsg(LogLevel.Debug, My.Resources.FoundGeminiEQUALS, foundDev.ToString)

        If Not foundDev Then
            FindReaderTimer.Enabled = True
        End If

    End Sub

    Private Sub InitUsbReader(ByVal serial As String)

        AppLogger.LogMsg(LogLevel.Debug, My.Resources.InitUsbReaderForSerialLOG, serial)

        ' If the manager is already running, this call only stops it, waiting up to 2000 ms, and
        ' does not start it again. If the stop does not finish in time, the status label shows
        ' that the shutdown is still pending.
        If mRdrMgr.IsRunning Then
            If (mRdrMgr.ShutdownWithWait(2000)) Then
                mInited = False
                SetButtonStates(False)
            Else
                ReaderStatus.Text = My.Resources.WaitingToShutDown

            End If
        Else

            ' The FTDI chip ID has already been obtained, specify it when starting up
            mRdrMgr.SerialNumber = serial
            mRdrMgr.Antenna = Antennas.Antenna1

            ' Connection, information and status results come back later through the mRdrMgr event
            ' handlers, not from this call.
            mRdrMgr.Start()
        End If

    End Sub

    Private Sub SetButtonStates(ByVal started As Boolean)
        If Not started Then
            FirmwareStatus.Text = My.Resources.NA
        End If
        ' Clearing the firmware label when not started keeps a stale version from showing after
        ' the reader stops.
        FlashButton.Enabled = started
    End Sub

#End Region

#Region "M5eControl Methods"

    Private Sub mRdrMgr_ConnectionStatusChanged(ByVal StatusIsConnected As Boolean) Handles mRdrMgr.ConnectionStatusChanged
        Try
            ' Events can be raised off the UI thread. BeginInvoke re-posts the same handler with
            ' the same arguments to the UI thread and returns without waiting; the handler then
            ' exits so the controls are touched only on the second, UI-thread pass.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ConnectionStatusChangedDelegate(AddressOf mRdrMgr_ConnectionStatusChanged), StatusIsConnected)
                Exit Sub
            End If

            If StatusIsConnected Then
                ReaderStatus.Text = My.Resources.ReaderReady
                mInited = True

                AppLogger.LogMsg(LogLevel.Debug, My.Resources.MRdrMgrConnectionStatusChangedSerialXActivation, mRdrMgr.SerialNumber, "(hidden)")
            Else
                AppLogger.LogMsg(LogLevel.Debug, My.Resources.MRdrMgrConnectionStatusChangedNotConnected)
                ReaderStatus.Text = My.Resources.ReaderConnectionLost
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.ErrorColonWith1Space, ex.Message)
        End Try
    End Sub

    Private Sub mRdrMgr_FlashingFWStatus(ByVal PercentDone As Integer, ByVal msg As String) Handles mRdrMgr.FlashingFWStatus
        If Me.InvokeRequired Then
            ' Progress updates use the same marshalling, so each percentage reaches the label in
            ' the order the updates were posted.
            Me.BeginInvoke(New M5eControl.FlashingFWStatuseDelegate(AddressOf mRdrMgr_FlashingFWStatus), PercentDone, msg)
            Exit Sub
        End If

        StatusLabel.Text = String.Format(My.Resources.Secs0Colon1, PercentDone, msg)
    End Sub

    Private Sub mRdrMgr_ReaderChipIdChange(ByVal sender As M5eControl, ByVal newId As UInt32) Handles mRdrMgr.ReaderChipIdChange

    End Sub

    Private Sub mRdrMgr_ReaderInformationChange(ByVal sender As M5eControl, ByVal RdrInfo As RenleTro.RFID.ThingMagic.ReaderInformation, ByVal ReaderSerialNumber As String) Handles mRdrMgr.ReaderInformationChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.ReaderInformationChangeDelegate(AddressOf mRdrMgr_ReaderInformationChange), sender, RdrInfo, ReaderSerialNumber)
                Exit Sub
            End If

            AppLogger.LogMsg(LogLevel.Debug, My.Resources.MRdrMgrReaderInformationChangeSerialXFWX, sender.SerialNumber, RdrInfo.ApplicationFWVersionString)

            Dim readerVersion As Version
            readerVersion = RdrInfo.AppFWVersion
            FirmwareStatus.Text = String.Format(My.Resources.MerlinSNX, sender.SerialNumber, readerVersion.ToString())


            ' This value decides two things: the minimum version checked below, and the firmware
            ' image chosen in the flash click.
            mHwVersion = CType(RdrInfo.HardwareVersion, HardwareVersions)

            Dim minVersion As New Version(9, 9, 9, 9)

            Select Case mHwVersion
                Case HardwareVersions.Module, HardwareVersions.Devkit
                    minVersion = mMinMSR1Version

                Case HardwareVersions.Nano
                    minVersion = mMinNanoVersion

                Case HardwareVersions.Micro
                    minVersion = mMinMicroVersion

                Case Else

            End Select

            Dim res As Integer = 0
            Dim resStr As String = ""
            res = readerVersion.CompareTo(minVersion)

            Select Case res
                Case -1 'we need to upgrade
                    resStr = My.Resources.NeedsTobeUpgraded
                    ' This is the only shown place that enables flashing. The equal and newer
                    ' cases leave the button as it was.
                    FlashButton.Enabled = True

                Case 0 'these are equal
                    resStr = My.Resources.TheFirmwareVersionInstalledMatchesTheLatestAvailable

                Case 1 'reader is newer
                    resStr = My.Resources.ThisLibraryAppMayNotBeCompatibleWithThisFirmwareVersion
            End Select

            StatusLabel.Text = resStr
            AppLogger.LogMsg(LogLevel.Debug, resStr)


        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.ErrorColonWith1Space, ex.Message)
        End Try

    End Sub

    Private Sub mRdrMgr_StatusChange(ByVal sender As M5eControl, ByVal NewStatus As M5eControl.CtrlState) Handles mRdrMgr.StatusChange
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New M5eControl.StatusChangeDelegate(AddressOf mRdrMgr_StatusChange), sender, NewStatus)
                Exit Sub
            End If

            Select Case NewStatus
                Case M5eControl.CtrlState.Idle
                    ReaderStatus.Text = My.Resources.ReaderReady

                Case M5eControl.CtrlState.Faulted
                    ReaderStatus.Text = My.Resources.ReaderInErrorState

                Case M5eControl.CtrlState.Stopped
                    ReaderStatus.Text = My.Resources.ReaderStopped
                    ' Stopping disables flashing and resets the firmware label, so a flash can
                    ' only begin after new reader information arrives.
                    SetButtonStates(False)

            End Select

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, My.Resources.ErrorColonWith1Space, ex.Message)
        End Try
    End Sub

#End Region

#Region "Button Click Methods"

    Private Sub btnFlashFirmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlashButton.Click
        Dim FirmwareStream As MemoryStream
        ' The image is chosen from the hardware version recorded in ReaderInformationChange;
        ' Module and Devkit share one image.
        Select Case mHwVersion
            Case HardwareVersions.Module, HardwareVersions.Devkit
                FirmwareStream = New MemoryStream(My.Resources.M5eFW_1_7_5_3)
            Case HardwareVersions.Nano
                FirmwareStream = New MemoryStream(My.Resources.NanoFW_1_9_0_1B)
            Case HardwareVersions.Micro
                FirmwareStream = New MemoryStream(My.Resources.MicroFW_1_B_2_5)
            Case Else
                'not supported return
                Exit Sub
        End Select

        AppLogger.LogMsg(LogLevel.Debug, My.Resources.StartingFirmwareUpload)

        StatusLabel.Text = My.Resources.WaitingUpToSomeMinutesToCompleteUpgrade
        ' Disabling the button before the upload prevents a second flash from starting. Progress
        ' is then reported through FlashingFWStatus to the status label.
        FlashButton.Enabled = False

        mRdrMgr.FlashFirmware(FirmwareStream)
    End Sub

#End Region

End Class
