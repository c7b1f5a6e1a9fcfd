' Drives one RFID reader module over a COM port or an FTDI USB serial number from a single
' controller thread. Public methods only queue CtrlEvent requests. ThreadMain reconnects when
' needed, drains the queue through ProcessEvent, then waits on a fixed set of handles whose index
' picks the next job: write, kill, continuous read poll or mass clear. Start requests arm a
' one-shot timer that queues ProcessTimeout, and worker results such as TagWritten are queued back
' so the same thread turns them into Stop events and public callbacks. Settings held in fields
' reach the module only when Initialize or UpdateTxPower next runs.
#Region " Imports "

Imports System.Threading
Imports RenleTro.RFID
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Logger
Imports RenleTro.FTDI
Imports RenleTro.Utility
Imports RenleTro.Threading

#End Region

''' <summary>
''' Every RaiseEvent in this class runs on the thread executing ThreadMain, since the public methods
''' and the timer callback only enqueue; handlers therefore run on that thread and hold up the
''' controller loop while they execute.
''' </summary>
Public Class M5eControl
    Inherits ThreadManager

#Region " Public Events "

#Region " Delegates "

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal IsConnected As Boolean)
    Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As M5eControl, ByVal ReaderInfo As ReaderInformation, ByVal ReaderSerialNumber As String)

    Public Delegate Sub FlashingFWStatuseDelegate(ByVal PercentDone As Integer, ByVal ErrMsg As String)
    ''' <summary>
    ''' Raised after every read attempt, including empty results and faulted reads, so an empty
    ''' TagList does not by itself mean the reader failed.
    ''' </summary>
    Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As M5eControl, ByVal TagList As List(Of ThingMagic.C1G2.RFIDTag))
    Public Delegate Sub StatusChangeDelegate(ByVal sender As M5eControl, ByVal Status As CtrlState)
    ''' <summary>
    ''' On success TagWritten is the EPCMemory that was requested and FailedMsg is Nothing; on
    ''' failure TagWritten is Nothing and FailedMsg carries the reason from WriteTag.
    ''' </summary>
    Public Delegate Sub WriteDataResponseDelegate(ByVal sender As M5eControl, ByVal Status As Boolean, ByVal TagWritten As EPCMemory, ByVal FailedMsg As String)
    Public Delegate Sub RFIDProcessTimeoutDelegate(ByVal sender As M5eControl)
    Public Delegate Sub ReaderChipIdChangeDelegate(ByVal sender As M5eControl, ByVal ChipID As UInteger)
    ''' <summary>
    ''' On success TagKilled holds the killed tag's FullEPC words; on failure it is Nothing and
    ''' FailedMsg is set.
    ''' </summary>
    Public Delegate Sub KillTagResponseDelegate(ByVal sender As Object, ByVal TagKilled() As UInt16, ByVal Status As Boolean, ByVal FailedMsg As String)


    Public Delegate Sub MassTagReadDelegate(ByVal sender As Object, ByVal TagRec As TagRecord)
    ''' <summary>
    ''' Only RaiseMassTagWriteResult raises this, and it always passes Status True with a fixed
    ''' message; failed mass writes are recorded in the TagRecord status instead.
    ''' </summary>
    Public Delegate Sub MassTagWriteResultDelegate(ByVal sender As Object, ByVal TagRec As TagRecord, ByVal Status As Boolean, ByVal FailedMsg As String)
    Public Delegate Sub MassTagVerifiedDelegate(ByVal sender As Object, ByVal TagRec As TagRecord)

#End Region

    Public Event FlashingFWStatus As FlashingFWStatuseDelegate

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event WriteDataResponse As WriteDataResponseDelegate
    Public Event RFIDProcessTimeout As RFIDProcessTimeoutDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate

    Public Event ReaderChipIdChange As ReaderChipIdChangeDelegate
    Public Event KillTagResponse As KillTagResponseDelegate

    Public Event MassTagRead As MassTagReadDelegate
    Public Event MassTagWriteResult As MassTagWriteResultDelegate
    Public Event MassTagVerified As MassTagVerifiedDelegate

#End Region

#Region " Enums "

#Region " Control Enums "

    ''' <summary>
    ''' Reported through StatusChange. Faulted is only raised as a notification and never stored
    ''' through SetState, so mCurrentState keeps the last non-fault state.
    ''' </summary>
    Public Enum CtrlState
        Idle
        Initializing
        ReadingTag
        WritingTag
        [Gen2Inventory]
        Gen2AutoInventory
        GetReaderStatus
        [Gen2WriteEPC]
        KillingTag
        MassTagClear
        Stopped
        Faulted
    End Enum

    ''' <summary>
    ''' Start and Stop ids come from the public methods, TagWritten, TagWriteFailed, TagKilled and
    ''' TagKillFailed are queued by ThreadMain after a worker branch runs, and ProcessTimeout comes
    ''' from the timer callback.
    ''' </summary>
    Public Enum CtrlEventId
        ReadTagStart
        ReadTagStop
        ReadTag
        ReadTagWithTID
        TagRead
        WriteTagStart
        WriteTagStop
        ReWriteTagStart
        ReWriteTagStop
        KillTagStart
        KillTagStop
        TagKilled
        TagKillFailed
        TagWritten
        TagWriteFailed
        ProcessTimeout
        GetReaderStatus
        MassTagClearStart
        MassTagClearStop
        FlashFirmware
    End Enum

    ''' <summary>
    ''' Queue item for the controller thread. The runtime type of Data depends on EventId: a Stream
    ''' for FlashFirmware, a boxed UInt16 for ReadTag, an EPCMemory for write starts and TagWritten,
    ''' a String for KillTagStart and failure messages, a UInt16 array for TagKilled and a Boolean
    ''' for MassTagClearStart.
    ''' </summary>
    Public Class CtrlEvent
        Public EventId As CtrlEventId
        Public Data As Object

        Public Sub New(ByVal EventId As CtrlEventId)
            Me.New(EventId, Nothing)
        End Sub

        Public Sub New(ByVal EventId As CtrlEventId, ByVal Data As Object)
            Me.EventId = EventId
            Me.Data = Data
        End Sub

        ''' <summary>
        ''' Gives the id name, plus the data text when present; a ReadTag request for 500 ms prints
        ''' as "ReadTag - 500".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim str As String = EventId.ToString()

            If (Data IsNot Nothing) Then
                str &= " - " & Data.ToString()
            End If

            Return str
        End Function
    End Class

#End Region

#End Region

#Region " Constants "

    Protected Const MIN_WAKEUP_INTERVAL_MS As Integer = 10000
    Protected Const MAX_WAKEUP_INTERVAL_MS As Integer = 60000
    ''' <summary>
    ''' Used as the WaitAny timeout in ThreadMain: after 60 seconds with no handle signalled, the
    ''' loop checks the module temperature instead.
    ''' </summary>
    Protected Const DEFAULT_WAKEUP_INTERVAL_MS As Integer = 60000
    ''' <summary>
    ''' Used as the read timeout in MassTagClearPoll, so each mass-clear pass reads for 250 ms.
    ''' </summary>
    Protected Const ThreadSleep As Integer = 250

#End Region

#Region " Non-Controller Declarations "

#Region " Protected Variables and Properties "

    Protected mWakeupInterval As Integer = DEFAULT_WAKEUP_INTERVAL_MS
    ''' <summary>
    ''' Created once here; the Connect helpers only create a new instance if this has become
    ''' Nothing, otherwise they reuse it after disconnecting.
    ''' </summary>
    Protected mMercuryComm As New MercuryComm
    Protected mReaderSerialNumber As String

    Protected mComPort As String = ""
    ''' <summary>
    ''' Setting a port clears SerialNumber, so only one connection route is kept. The value is only
    ''' used by Initialize, which runs when the reader is not connected.
    ''' </summary>
    Public Property ComPort() As String
        Get
            Return mComPort
        End Get
        Set(ByVal value As String)
            mComPort = value
            mSerialNumber = Nothing
        End Set
    End Property

    Protected mSerialNumber As String = ""
    ''' <summary>
    ''' FTDI USB serial number of the reader. Setting it clears ComPort, and Initialize tries it
    ''' before ComPort.
    ''' </summary>
    Public Property SerialNumber() As String
        Get
            Return mSerialNumber
        End Get
        Set(ByVal Value As String)
            mSerialNumber = Value
            mComPort = Nothing
        End Set
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mMercuryComm IsNot Nothing AndAlso mMercuryComm.IsConnected
        End Get
    End Property

    ''' <summary>
    ''' Set True after a successful Initialize and whenever a job stops or times out; set False when
    ''' a read, write, kill or mass clear starts.
    ''' </summary>
    Protected mIsIdle As Boolean = False
    Public ReadOnly Property IsIdle() As Boolean
        Get
            Return mIsIdle
        End Get
    End Property


    Protected mTxPower_dBm As Double = 20.0
    ''' <summary>
    ''' The setter clamps to the limits the MercuryComm instance reports; with a maximum of 30, a
    ''' value of 32.5 is stored as 30.
    ''' </summary>
    Public Property TxPower() As Double
        Get
            Return mTxPower_dBm
        End Get
        Set(ByVal Value As Double)
            If (Value < MinTxPower_dBm) Then
                Value = MinTxPower_dBm
            ElseIf (Value > MaxTxPower_dBm) Then
                Value = MaxTxPower_dBm
            End If

            ' The flag is raised only on a real change and is consumed by the poll branch of
            ' ThreadMain, which pushes the new power before the next read.
            If (Value <> mTxPower_dBm) Then
                mTxPowerChanged_TF = True
            End If

            mTxPower_dBm = Value
        End Set
    End Property

    Protected mAntenna As Antennas = Antennas.Antenna1
    ''' <summary>
    ''' UpdateTxPower uses this value for both the transmit and the receive port.
    ''' </summary>
    Public Property Antenna() As Antennas
        Get
            Return mAntenna
        End Get
        Set(ByVal Value As Antennas)
            mAntenna = Value
        End Set
    End Property
    Public ReadOnly Property MinTxPower_dBm() As Double
        Get
            Return mMercuryComm.MinTxPower_dBm
        End Get
    End Property

    Public ReadOnly Property MaxTxPower_dBm() As Double
        Get
            Return mMercuryComm.MaxTxPower_dBm
        End Get
    End Property
    ''' <summary>
    ''' Filled by GetCurrentTemperature, both in the idle health check and before every TID read.
    ''' </summary>
    Protected mTempDegreesC As Byte
    Protected mOperatingRegion As RegionCodes = RegionCodes.NORTHAMERICA
    ''' <summary>
    ''' Sent to the module only during Initialize. Initialize may overwrite it with a fallback
    ''' region when the connected module rejects it.
    ''' </summary>
    Public Property OperatingRegion() As RegionCodes
        Get
            Return mOperatingRegion
        End Get
        Set(ByVal value As RegionCodes)
            mOperatingRegion = value
        End Set
    End Property

    ''' <summary>
    ''' Written by the TxPower setter on the caller's thread and cleared by ThreadMain after
    ''' UpdateTxPower.
    ''' </summary>
    Private mTxPowerChanged_TF As Boolean = False

#End Region

#Region " RFID Variables and Properties "

    ''' <summary>
    ''' The UInt32 constant and the two-word array hold the same 32 bits, high word first; KillTag
    ''' writes the array into the tag and then kills with the constant, so they must stay equal.
    ''' </summary>
    Protected Const KILL_PASSWORD As UInt32 = &HDEADC0DEUI
    Protected Shared ReadOnly KILL_PASSWORD_ARRAY As UInt16() = New UInt16() {&HDEAD, &HC0DE}

    'For configuring Q values
    Protected mGen2StartingQ As Byte = 4

    'For configuring Sesion values
    Protected mGen2Session As C1G2.Session = C1G2.Session.S0


    ''' <summary>
    ''' Sent to the module by UpdateTxPower, so a new session applies at the next start event or
    ''' power update.
    ''' </summary>
    Public Property Gen2Session() As C1G2.Session
        Get
            Return mGen2Session
        End Get
        Set(ByVal Value As C1G2.Session)
            mGen2Session = Value
        End Set
    End Property

    'For Configuring target values
    Protected mGen2Target As C1G2.Target = C1G2.Target.A
    ''' <summary>
    ''' Sent by UpdateTxPower as protocol parameter 1.
    ''' </summary>
    Public Property Gen2Target() As C1G2.Target
        Get
            Return mGen2Target
        End Get
        Set(ByVal Value As C1G2.Target)
            mGen2Target = Value
        End Set
    End Property

    ''' <summary>
    ''' The parameter is a Byte, so the lower bound always holds; values 16 to 255 are ignored
    ''' without error and the previous Q is kept.
    ''' </summary>
    Public Property Gen2StartingQ() As Byte
        Get
            Return mGen2StartingQ
        End Get
        Set(ByVal Value As Byte)
            If (Value >= 0) AndAlso (Value <= 15) Then
                mGen2StartingQ = Value
            Else
                'Do nothing (Value is out of allowed range)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set by WriteTagStart on the controller thread, then read by the write branch of ThreadMain
    ''' and queued as the data of TagWritten.
    ''' </summary>
    Protected mEPCMemToWrite As EPCMemory
    ''' <summary>
    ''' True for ReWriteTagStart; makes WriteTag keep the serial words already on the tag.
    ''' </summary>
    Protected mTagRewrite As Boolean
    ''' <summary>
    ''' Holds the EPC hex string from StartKillTag that KillTag compares against the tag it reads.
    ''' </summary>
    Protected mTagToWrite As String

#End Region

#End Region

#Region " Controller Declarations and Properties "

    ''' <summary>
    ''' Its WaitDequeue handle sits at index 1 of the ThreadMain wait set, so queuing any event
    ''' wakes the controller loop.
    ''' </summary>
    Protected mEventQueue As New BlockingQueue(Of CtrlEvent)(5)
    ''' <summary>
    ''' Changed only by SetState and by the ProcessTimeout handler.
    ''' </summary>
    Protected mCurrentState As CtrlState = CtrlState.Stopped

    ''' <summary>
    ''' The reader's serial number as reported by MercuryComm, or Nothing when there is no
    ''' MercuryComm instance.
    ''' </summary>
    Public ReadOnly Property Id() As String
        Get
            Dim Serial As String = Nothing
            If mMercuryComm IsNot Nothing Then
                Serial = mMercuryComm.ReaderSerialNumber
            End If

            Return Serial
        End Get
    End Property

    ''' <summary>
    ''' Joins the USB serial number and the reader Id; with SerialNumber "A1" and Id "42" this gives
    ''' "A1:42", and with only a COM port set it starts with the colon.
    ''' </summary>
    Public ReadOnly Property ActivationKey() As String
        Get
            Return SerialNumber & ":" & Id
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "M5e Reader Control"
        End Get
    End Property

    ''' <summary>
    ''' The stream is read later, when the controller thread handles the event, so the caller must
    ''' keep it open and positioned at the image header until flashing ends.
    ''' </summary>
    Public Sub FlashFirmware(ByVal FWStrm As IO.Stream)
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.FlashFirmware, FWStrm))
    End Sub

    ''' <summary>
    ''' One-shot read: no timer is armed and no state change is reported; the tags arrive through
    ''' RFIDTagsRead.
    ''' </summary>
    Public Sub ReadTag(ByVal Timeout_ms As UInt16)
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTag, Timeout_ms))
    End Sub

    ''' <summary>
    ''' Handled exactly like StartReadTag; both start the continuous poll, which reads TID data.
    ''' </summary>
    Public Sub StartReadWithTID(ByVal Timeout_ms As Integer)
        mProcessTimeOut_ms = Timeout_ms
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagWithTID))
    End Sub


    ''' <summary>
    ''' mProcessTimeOut_ms is written on the caller's thread and read when the controller processes
    ''' the start, so the most recent Start call's timeout is used.
    ''' </summary>
    Public Sub StartReadTag(ByVal TimeOut_ms As Integer)
        mProcessTimeOut_ms = TimeOut_ms
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStart))
    End Sub

    ''' <summary>
    ''' Returns True once the controller has handled ReadTagStop; mReadTagStopped is auto-reset, so
    ''' a signal left by an earlier stop that nobody waited for also satisfies this wait.
    ''' </summary>
    Public Function StopReadTagWithWait(Optional ByVal Timeout_ms As Integer = 1500) As Boolean
        Dim Stopped As Boolean = False

        StopReadTag()

        If (mReadTagStopped.WaitOne(Timeout_ms, False)) Then
            Stopped = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Failure, "Time-out waiting for the Read Tag process to stop.")
        End If

        Return Stopped

    End Function

    Public Sub StopReadTag()
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStop), 0)
    End Sub

    ''' <summary>
    ''' The write is tried once on the next loop pass, and only if exactly one tag answers.
    ''' </summary>
    Public Sub StartWriteTag(ByVal Timeout_ms As Integer, ByVal EPCMem As EPCMemory)
        mProcessTimeOut_ms = Timeout_ms
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStart, EPCMem))
    End Sub

    ''' <summary>
    ''' Same as StartWriteTag except that WriteTag copies words 4 to 6 from the tag's current EPC
    ''' into the data it writes.
    ''' </summary>
    Public Sub StartReWriteTag(ByVal TimeOut_ms As Integer, ByVal EPCMem As EPCMemory)
        mProcessTimeOut_ms = TimeOut_ms
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReWriteTagStart, EPCMem))
    End Sub

    ''' <summary>
    ''' Also signalled when the controller stops a write after TagWritten or TagWriteFailed, so a
    ''' pending signal from such a stop can make this return True immediately.
    ''' </summary>
    Public Function StopWriteTagWithWait(Optional ByVal Timeout_ms As Integer = 1500) As Boolean
        Dim Stopped As Boolean = False

        StopWriteTag()

        If (mWriteTagStopped.WaitOne(Timeout_ms, False)) Then
            Stopped = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Failure, "Time-out waiting for the Write Tag process to stop.")
        End If

        Return Stopped

    End Function

    Public Sub StopWriteTag()
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStop))
    End Sub

    ''' <summary>
    ''' TagToKill must be the exact FullEPCHexString of the tag, because KillTag aborts on any
    ''' string mismatch.
    ''' </summary>
    Public Sub StartKillTag(ByVal TimeOut_ms As Integer, ByVal TagToKill As String)
        mProcessTimeOut_ms = TimeOut_ms
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.KillTagStart, TagToKill))
    End Sub

    Public Function StopKillTagWithWait(Optional ByVal Timeout_ms As Integer = 1500) As Boolean
        Dim Stopped As Boolean = False

        StopKillTag()

        If (mKillTagStopped.WaitOne(Timeout_ms, False)) Then
            Stopped = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Failure, "Time-out waiting for the Kill Tag process to stop.")
        End If

        Return Stopped

    End Function

    Public Sub StopKillTag()
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.KillTagStop))
    End Sub

    ''' <summary>
    ''' Unique is passed to the new MassTagWriteManager. No process timeout is armed for mass clear,
    ''' so it runs until StopMassTagClear.
    ''' </summary>
    Public Sub StartMassTagClear(ByVal Unique As Boolean)
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.MassTagClearStart, Unique))
    End Sub

    Public Function StopMassTagClearWithWait(ByVal Timeout_ms As Integer) As Boolean
        Dim Stopped As Boolean = False

        StopMassTagClear()

        If (mMassTagClearStopped.WaitOne(Timeout_ms, False)) Then
            Stopped = True
        Else
            AppLogger.LogMsg(LogLevel.Failure, "Time-out waiting for the Mass Tag Clear process to stop.")
        End If

        Return Stopped
    End Function

    Public Sub StopMassTagClear()
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.MassTagClearStop))
    End Sub
#End Region

#Region " Controller Main Thread "

    ''' <summary>
    ''' Loop of the controller thread. Each pass checks for shutdown, reconnects if needed, drains
    ''' queued events, then waits for one handle and runs the matching job. Exceptions are logged
    ''' and raised as Faulted, and the loop continues.
    ''' </summary>
    Protected Overrides Sub ThreadMain()
        ' WaitAny returns the lowest signalled index, so this order is the priority: shutdown,
        ' queued events, write, kill, read poll and then mass clear. A pending write or kill
        ' therefore runs before the next poll.
        Dim WaitHandles(5) As WaitHandle
        WaitHandles(0) = MyBase.ShutdownEvent
        WaitHandles(1) = mEventQueue.WaitDequeue
        WaitHandles(2) = mWriteTagEvent
        WaitHandles(3) = mKillTagEvent
        WaitHandles(4) = mPollReaderEvent
        WaitHandles(5) = mMassTagClearEvent

        'Reinitialize
        Dim ShutdownMsgHandled As Boolean = False
        Dim WaitStatus As Integer = -1

        Do
            Try
                'First, check for shut down
                If MyBase.ShutdownEvent.WaitOne(100, False) = True Then
                    ShutdownMsgHandled = True

                    'Quit other threads if they are running
                    mWriteTagEvent.Reset()
                    mPollReaderEvent.Reset()
                    mMassTagClearEvent.Reset()
                Else
                    If (Not IsConnected) Then
                        ' On failure Initialize sleeps one second and returns, so the loop keeps
                        ' retrying about once a second until the reader answers or shutdown is
                        ' signalled.
                        Initialize()
                    Else
                        ' Events queued by ProcessEvent itself, such as the WriteTagStop queued
                        ' after TagWritten, are picked up by this same drain before the wait.
                        While (Not mEventQueue.IsEmpty)
                            ProcessEvent(mEventQueue.Dequeue())
                        End While

                        WaitStatus = WaitHandle.WaitAny(WaitHandles, mWakeupInterval, False)

                        Select Case (WaitStatus)
                            ' Shutdown and queued events are both handled at the top of the next
                            ' pass.
                            Case 0, 1
                                'Do nothing

                            Case 2 'Write Tag Event
                                Dim ErrMsg As String = Nothing

                                If (WriteTag(mEPCMemToWrite, ErrMsg)) Then
                                    mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagWritten, mEPCMemToWrite))
                                Else
                                    mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagWriteFailed, ErrMsg))
                                End If
                                ' Reset here so one StartWriteTag produces exactly one write
                                ' attempt; the result is delivered through the queue on the next
                                ' pass.
                                mWriteTagEvent.Reset()

                            Case 3 'Kill Tag Event
                                ' The kill event is not reset in this branch; it is cleared by the
                                ' KillTagStop that the TagKilled or TagKillFailed handler queues,
                                ' which the next drain processes before WaitAny runs again.
                                Dim ErrMsg As String = Nothing
                                Dim TagKilled() As UInt16 = Nothing

                                If (KillTag(mTagToWrite, TagKilled, ErrMsg)) Then
                                    mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagKilled, TagKilled))
                                Else
                                    mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagKillFailed, ErrMsg))
                                End If


                            Case 4 'Poll Reader Event
                                ' mPollReaderEvent is manual-reset and stays set, so this branch
                                ' runs on every pass until ReadTagStop or ProcessTimeout clears
                                ' it, giving a continuous read.
                                If (mTxPowerChanged_TF) Then
                                    UpdateTxPower()
                                    mTxPowerChanged_TF = False
                                End If

                                ' The Byte and UInt16 arguments bind to the overload that reads
                                ' TID data, here a DataLength of 6 with a 1000 ms timeout.
                                ReadTagGen2(6, 1000)

                            Case 5 'Mass Tag Clear Event
                                ' Also repeats on every pass while mMassTagClearEvent stays set.
                                MassTagClearPoll()

                            ' No activity for mWakeupInterval: a failed temperature read is
                            ' treated as a lost module, and disconnecting makes the next pass run
                            ' Initialize.
                            Case WaitHandle.WaitTimeout
                                'Since the MercuryAPI is unstable, poll the reader's temperature
                                'from time to time in order to verify normal opertions
                                If Not mMercuryComm.GetCurrentTemperature(mTempDegreesC) Then
                                    RaiseEvent StatusChange(Me, CtrlState.Faulted)
                                    Disconnect()
                                End If
                        End Select
                    End If
                End If


            Catch ex As Exception
                ' The loop continues after the error; connection state decides whether the next
                ' pass reinitializes.
                RaiseEvent StatusChange(Me, CtrlState.Faulted)
                AppLogger.LogMsg(LogLevel.Error, "Error: {0}", ex.Message)
            End Try

            ' Checked outside the Try so shutdown still disconnects and reports Stopped even if
            ' the Try block threw.
            If (ShutdownMsgHandled = True) Then
                Disconnect()
                RaiseEvent StatusChange(Me, CtrlState.Stopped)
                Exit Do
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Runs on the controller thread for every dequeued event; all state changes and callbacks for
    ''' start, stop, result and timeout events happen here.
    ''' </summary>
    Private Sub ProcessEvent(ByVal Evt As CtrlEvent)
        Select Case (Evt.EventId)
            Case CtrlEventId.FlashFirmware
                RaiseEvent FlashingFWStatus(0, "Starting Firmware Flash...")

                ' The header is an 8-byte magic word, a 4-byte chip id and 4 skipped bytes; the
                ' rest of the stream is the image.
                Dim FWStrmReader As New ByteReader(CType(Evt.Data, System.IO.Stream))
                Dim magicWord = FWStrmReader.ReadUInt64
                Dim chipid = FWStrmReader.ReadUInt32
                FWStrmReader.ReadUInt32()
                ' On a header mismatch the handler returns after only the first status message;
                ' nothing is erased and the reader stays in its current mode.
                If magicWord <> &H544D2D535061696BUL Then
                    Return
                End If
                If chipid <> &H2 Then
                    Return
                End If
                RaiseEvent FlashingFWStatus(0, "Starting Serial Bootloader...")
                System.Threading.Thread.Sleep(200)
                ' The pauses around the baud change give the module time before the bootloader
                ' command is sent at the new rate.
                mMercuryComm.SetBaudRate(BaudRates.Baud230400)
                System.Threading.Thread.Sleep(200)
                mMercuryComm.StartBootloader()
                RaiseEvent FlashingFWStatus(0, "Erasing old Firmware...")
                mMercuryComm.EraseFlashSector(&H8959121UI, FlashMemorySector.AppFirmware)
                Dim Address As UInteger = 0
                Dim ImageBuffer() As Byte
                Dim bytesremaining = FWStrmReader.BytesRemaining
                RaiseEvent FlashingFWStatus(0, "Programming Firmware...")
                While Not FWStrmReader.EndOfData
                    ' Sends the image in 240-byte chunks, the last one possibly shorter; an empty
                    ' chunk ends flashing without the completion message.
                    ImageBuffer = FWStrmReader.ReadBytes(240)
                    If ImageBuffer.Length = 0 Then Return 'An exception occured
                    mMercuryComm.WriteFlashSector(&H2254410UI, Address, FlashMemorySector.AppFirmware, ImageBuffer)
                    ' The flash address advances by the bytes sent, so chunks land at 0, 240, 480
                    ' and so on.
                    Address += ImageBuffer.Length
                    ' Progress is the fraction consumed since the header; with 48000 image bytes,
                    ' the first chunk gives 0.5, which CInt rounds to 0, and 24000 bytes give 50.
                    RaiseEvent FlashingFWStatus(CInt((bytesremaining - FWStrmReader.BytesRemaining) / bytesremaining * 100), "Programming Firmware...")
                End While
                RaiseEvent FlashingFWStatus(100, "Firmware programming complete.")
                ' Initialize scans the baud list from 9600 again, since the baud was raised to
                ' 230400 for flashing.
                Disconnect() 'Reconnect will set us back to the Application
                Initialize()
            Case CtrlEventId.ReadTagStart, CtrlEventId.ReadTagWithTID
                UpdateTxPower()
                mPollReaderEvent.Set()
                mIsIdle = False
                SetState(CtrlState.ReadingTag)
                ' One-shot timer: due after mProcessTimeOut_ms with no period, so it fires
                ' ProcessTimeout once unless a stop disarms it first.
                mProcessTimeOutTimer.Change(mProcessTimeOut_ms, System.Threading.Timeout.Infinite)

            Case CtrlEventId.ReadTag
                UpdateTxPower()

                ' Data was boxed from a UInt16 in ReadTag, so DirectCast unboxes it, and the
                ' UInt16 argument binds to the timeout-only overload.
                ReadTagGen2(DirectCast(Evt.Data, UInt16))

            Case CtrlEventId.TagRead

            ' Disarms the timer before clearing the poll event, then signals any
            ' StopReadTagWithWait caller.
            Case CtrlEventId.ReadTagStop
                mProcessTimeOutTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
                mPollReaderEvent.Reset()
                SetState(CtrlState.Idle)
                mIsIdle = True
                mReadTagStopped.Set()
            Case CtrlEventId.WriteTagStart, CtrlEventId.ReWriteTagStart
                ' Data is the EPCMemory passed to StartWriteTag or StartReWriteTag.
                mEPCMemToWrite = CType(Evt.Data, EPCMemory)
                mTagRewrite = Evt.EventId = CtrlEventId.ReWriteTagStart
                mIsIdle = False
                ' Raised directly rather than through SetState, so mCurrentState keeps its
                ' previous value while writing.
                RaiseEvent StatusChange(Me, CtrlState.WritingTag)
                UpdateTxPower()
                mWriteTagEvent.Set()
                mProcessTimeOutTimer.Change(mProcessTimeOut_ms, System.Threading.Timeout.Infinite)

            Case CtrlEventId.KillTagStart
                mTagToWrite = DirectCast(Evt.Data, String)
                mIsIdle = False
                SetState(CtrlState.KillingTag)
                UpdateTxPower()
                mKillTagEvent.Set()
                mProcessTimeOutTimer.Change(mProcessTimeOut_ms, System.Threading.Timeout.Infinite)

            Case CtrlEventId.TagKilled
                ' StopKillTag queues KillTagStop, which the same drain processes after this
                ' handler, so the kill event, the timer and the idle state are settled before the
                ' next WaitAny.
                StopKillTag()
                RaiseEvent KillTagResponse(Me, TryCast(Evt.Data, UInt16()), True, Nothing)

            Case CtrlEventId.TagKillFailed
                StopKillTag()
                RaiseEvent KillTagResponse(Me, Nothing, False, Evt.Data.ToString())

            Case CtrlEventId.TagWritten
                ' The queued WriteTagStop disarms the timer and reports Idle or ReadingTag after
                ' this callback has been raised.
                StopWriteTag()
                RaiseEvent WriteDataResponse(Me, True, TryCast(Evt.Data, EPCMemory), Nothing)

            Case CtrlEventId.TagWriteFailed
                StopWriteTag()
                RaiseEvent WriteDataResponse(Me, False, Nothing, Evt.Data.ToString())

            Case CtrlEventId.WriteTagStop, CtrlEventId.ReWriteTagStop
                mProcessTimeOutTimer.Change(Timeout.Infinite, Timeout.Infinite)
                mWriteTagEvent.Reset()

                ' A zero-timeout WaitOne only tests the manual-reset poll event without clearing
                ' it; if a continuous read is still running, the state goes back to ReadingTag
                ' instead of Idle.
                If (Not mPollReaderEvent.WaitOne(0, False)) Then
                    mIsIdle = True
                    RaiseEvent StatusChange(Me, CtrlState.Idle)
                Else
                    RaiseEvent StatusChange(Me, CtrlState.ReadingTag)
                End If

                mWriteTagStopped.Set()

            Case CtrlEventId.KillTagStop
                mProcessTimeOutTimer.Change(Timeout.Infinite, Timeout.Infinite)
                mKillTagEvent.Reset()

                If (Not mPollReaderEvent.WaitOne(0, False)) Then
                    mIsIdle = True
                    SetState(CtrlState.Idle)
                Else
                    SetState(CtrlState.ReadingTag)
                End If

                mKillTagStopped.Set()

            ' A new manager is created for every start, so records from an earlier mass clear are
            ' discarded and every tag is treated as new.
            Case CtrlEventId.MassTagClearStart
                UpdateTxPower()
                mMassTagMgr = New MassTagWriteManager(CBool(Evt.Data))
                mMassTagClearEvent.Set()
                mIsIdle = False
                SetState(CtrlState.MassTagClear)

            Case CtrlEventId.MassTagClearStop
                mMassTagClearEvent.Reset()
                SetState(CtrlState.Idle)
                mIsIdle = True
                mMassTagClearStopped.Set()

            ' Clears the poll, write and mass-clear events and sets mCurrentState directly, so
            ' StatusChange Idle is raised even if the state was already Idle.
            Case CtrlEventId.ProcessTimeout
                mIsIdle = True
                mPollReaderEvent.Reset()
                mWriteTagEvent.Reset()
                mMassTagClearEvent.Reset()
                mCurrentState = CtrlState.Idle

                RaiseEvent StatusChange(Me, CtrlState.Idle)
                RaiseEvent RFIDProcessTimeout(Me)

        End Select

    End Sub

    ''' <summary>
    ''' Raises StatusChange only when the state really changes; setting the same state twice is
    ''' silent.
    ''' </summary>
    Protected Sub SetState(ByVal NewState As CtrlState)
        If (mCurrentState <> NewState) Then
            RaiseEvent StatusChange(Me, NewState)
        End If

        mCurrentState = NewState
    End Sub

#Region " Controller State Implementations "

    ''' <summary>
    ''' Connects by serial number or COM port, then configures protocol, region and reader settings.
    ''' Only when every step succeeds does it report the connection and reader information and mark
    ''' the controller idle. On any failure the module ends up disconnected, so ThreadMain calls
    ''' this again on its next pass.
    ''' </summary>
    Private Sub Initialize()
        Dim ComError As String = Nothing

        ' Receives the baud rate that connected, through the ByRef parameter; nothing later reads
        ' it.
        Dim Baud As UInteger = 9600
        RaiseEvent StatusChange(Me, CtrlState.Initializing)

        If (String.IsNullOrEmpty(mSerialNumber) = False) Then
            ComError = ConnectToFTDIUSBPort(mSerialNumber, Baud)

        ElseIf (String.IsNullOrEmpty(mComPort) = False) Then
            ComError = ConnectToComPort(mComPort, Baud)

        Else
            ComError = "No ComPort Specified"
        End If

        If (String.IsNullOrEmpty(ComError) = False) Then
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
            ' The one-second pause sets the retry rate, because ThreadMain calls Initialize again
            ' right away while still disconnected.
            System.Threading.Thread.Sleep(1000) 'Sleep for 1 Second before trying again
            Return

        End If

        Dim ModuleOK As Boolean = False

        If (mMercuryComm.IsConnected = True) Then
            ModuleOK = mMercuryComm.SetCurrentTagProtocol(ApplicationProtocol.Gen2)

            Dim HwVersion As UInt32 = mMercuryComm.ReaderInfo.HardwareVersion

            ' If the module rejects the configured region, a default is chosen by hardware
            ' version; for the second listed version it is EUROPE_UPPERBAND, for the others
            ' NORTHAMERICA, and any other version keeps the configured region.
            If (HwVersion = &H1000003UI) OrElse (HwVersion = 3UI) Then
                If Not mMercuryComm.IsValidOperatingRegion(mOperatingRegion) Then
                    mOperatingRegion = RegionCodes.NORTHAMERICA
                End If
            ElseIf (HwVersion = &H30000002UI) Then
                If Not mMercuryComm.IsValidOperatingRegion(mOperatingRegion) Then
                    mOperatingRegion = RegionCodes.EUROPE_UPPERBAND
                End If
            ElseIf (HwVersion = &H20000001UI) Then
                If Not mMercuryComm.IsValidOperatingRegion(mOperatingRegion) Then
                    mOperatingRegion = RegionCodes.NORTHAMERICA
                End If
            End If


            ' Each setting runs only if all earlier ones succeeded, so the first failure skips the
            ' rest and leads to the disconnect below.
            If ModuleOK = True Then ModuleOK = mMercuryComm.SetCurrentRegion(mOperatingRegion)
            If ModuleOK = True Then ModuleOK = mMercuryComm.SetReaderConfiguration(ReaderConfigCode.ANTENNANUM, 1)
            If ModuleOK = True Then ModuleOK = mMercuryComm.SetReaderConfiguration(ReaderConfigCode.HOPTIME, 1)
            If ModuleOK = True Then ModuleOK = mMercuryComm.SetReaderConfiguration(ReaderConfigCode.FREQUENCYINDEX, 0)
            If ModuleOK = True Then ModuleOK = mMercuryComm.SetReaderConfiguration(ReaderConfigCode.USERMODE, 1)

            If (ModuleOK = True) Then
                RaiseEvent ConnectionStatusChanged(True)
                RaiseEvent ReaderInformationChange(Me, mMercuryComm.ReaderInfo, mMercuryComm.ReaderSerialNumber)
                mIsIdle = True

            Else
                ' Disconnecting makes IsConnected False, which is what sends ThreadMain back into
                ' Initialize.
                If (mMercuryComm.IsConnected = True) Then mMercuryComm.Disconnect()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tries each rate in BaudRateList in order and keeps the first that connects. Returns Nothing
    ''' on success or an error message, and raises ConnectionStatusChanged either way.
    ''' </summary>
    Private Function ConnectToComPort(ByVal ComPort As String, ByRef BaudRate As UInteger) As String
        If (mMercuryComm Is Nothing) Then
            mMercuryComm = New MercuryComm()
        Else
            mMercuryComm.Disconnect()
        End If


        If (String.IsNullOrEmpty(ComPort) = False) Then
            Dim Baud As Integer

            For Each Baud In BaudRateList
                mMercuryComm.Connect(ComPort, Baud)

                If (mMercuryComm.IsConnected = True) Then
                    BaudRate = CUInt(Baud)
                    Exit For
                End If
            Next
        End If

        RaiseEvent ConnectionStatusChanged(mMercuryComm.IsConnected)

        If (mMercuryComm.IsConnected = False) Then Return "Could not connect to the RFID Reader Module."
        Return Nothing
    End Function

    ''' <summary>
    ''' Same scan as ConnectToComPort, but builds a new FTDI connection for each baud rate (8 data
    ''' bits, no parity, one stop bit) and reports the FTDI chip id once connected.
    ''' </summary>
    Private Function ConnectToFTDIUSBPort(ByVal SerialNumber As String, ByRef BaudRate As UInteger) As String
        If (mMercuryComm Is Nothing) Then
            mMercuryComm = New MercuryComm()
        Else
            mMercuryComm.Disconnect()
        End If


        If (String.IsNullOrEmpty(SerialNumber) = False) Then
            Dim Baud As Integer

            For Each Baud In BaudRateList
                Dim FTDIConn As New FTDIUSBConnection(SerialNumber, Baud, FTDI.Data_Bits.BITS_8, FTDI.Parity.NONE, FTDI.Stop_Bits.STOP_BITS_1)
                mMercuryComm.Connect(FTDIConn)

                If (mMercuryComm.IsConnected = True) Then
                    Dim ChipID As UInt32 = 0

                    ' The chip id is reported only if the FTDI stream returns it; a failed query
                    ' does not fail the connection.
                    If (FTDIConn.FTDIStream.GetChipID(ChipID) = True) Then
                        RaiseEvent ReaderChipIdChange(Me, ChipID)
                    End If

                    BaudRate = CUInt(Baud)
                    Exit For
                End If
            Next
        End If

        RaiseEvent ConnectionStatusChanged(mMercuryComm.IsConnected)

        If (mMercuryComm.IsConnected = False) Then Return "Could not connect to the RFID Reader Module."
        Return Nothing
    End Function

    ''' <summary>
    ''' Raises ConnectionStatusChanged(False) even when nothing was connected; the return value is
    ''' always 0.
    ''' </summary>
    Private Function Disconnect() As Integer
        If (mMercuryComm Is Nothing = False) Then
            If (mMercuryComm.IsConnected = True) Then
                mMercuryComm.Disconnect()
            End If
        End If

        RaiseEvent ConnectionStatusChanged(False)

        Return 0
    End Function

    ''' <summary>
    ''' Pushes power, antenna and Gen2 session, Tari and target settings in order, stopping at the
    ''' first failure. Callers in this class discard the result, so a failed step is not reported.
    ''' </summary>
    Private Function UpdateTxPower() As Boolean
        Dim Succeeded As Boolean = False

        ' The module takes power in hundredths of a dBm: 20.0 dBm is sent as 2000.
        Succeeded = (mMercuryComm.SetReadTxPower(CUShort(mTxPower_dBm * 100)))

        If (Succeeded = True) Then
            Succeeded = (mMercuryComm.SetWriteTxPower(CUShort(mTxPower_dBm * 100)))
        End If
        If (Succeeded = True) Then
            Succeeded = mMercuryComm.SetSingleTagAntennaPort(mAntenna, mAntenna)
        End If
        If (Succeeded = True) Then
            Succeeded = mMercuryComm.SetProtocolConfiguration(ProtocolValue.Gen2, 0, Nothing, mGen2Session)
        End If

        'Set the Tari value to 0 for 25 us Tari
        If (Succeeded = True) Then
            Succeeded = (mMercuryComm.SetProtocolConfiguration(ProtocolValue.Gen2, 18, 0, Nothing))

        End If

        If (Succeeded = True) Then
            Succeeded = (mMercuryComm.SetProtocolConfiguration(ProtocolValue.Gen2, 1, 1, mGen2Target))
        End If

        If (Succeeded = True) Then
            Succeeded = (mMercuryComm.SetProtocolConfiguration(ProtocolValue.Gen2, 2, Nothing, CByte(1)))

        End If

        Return Succeeded
    End Function

    ''' <summary>
    ''' Single inventory with the given timeout, reading EPCs with RSSI and no memory data.
    ''' RFIDTagsRead is raised after every attempt, empty or not.
    ''' </summary>
    Private Sub ReadTagGen2(Optional ByVal Timeout_ms As UInt16 = 500)

        Dim TagsRead As New List(Of C1G2.RFIDTag)
        Dim TagsFound As New List(Of C1G2.RFIDTag)
        Dim NumTagsRead As Byte
        Dim Succeeded As Boolean = False

        Try
            mMercuryComm.ClearTagBuffer()
            Succeeded = mMercuryComm.ReadTagMultiple(Timeout_ms, NumTagsRead)

            ' The buffer is only queried when the module counted at least one tag.
            If ((Succeeded = True) AndAlso (NumTagsRead > 0)) Then
                Succeeded = mMercuryComm.GetTagsInBuffer(MetaDataFlags.RSSI, TagsFound)
            End If

            If Not Succeeded Then
                ' Faulted is raised only when the module's last status is not Successful; a failed
                ' call with a Successful status yields just an empty list.
                If (mMercuryComm.LastStatusCode <> MercuryComm.StatusCode.Successful) Then
                    RaiseEvent StatusChange(Me, CtrlState.Faulted)
                End If
            End If

            TagsRead.AddRange(TagsFound)

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error: {0}", ex.Message)
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
        End Try

        RaiseEvent RFIDTagsRead(Me, TagsRead)

    End Sub

    ''' <summary>
    ''' Inventory that also reads DataLength units of TID memory from address 0, with data, antenna
    ''' and RSSI metadata. It drains the module's tag buffer until its count is zero and always
    ''' raises RFIDTagsRead.
    ''' </summary>
    Private Sub ReadTagGen2(ByVal DataLength As Byte, Optional ByVal Timeout_ms As UInt16 = 500)
        Dim TagsRead As New List(Of C1G2.RFIDTag)
        Dim NumTagsRead As Byte

        Dim TagsFound As New List(Of C1G2.RFIDTag)
        Dim Succeeded As Boolean = False

        ' Static keeps the value across calls; nothing in this class changes it from
        ' CONFIGURED_LIST.
        Static AntennaIndex As AntennaSelection = AntennaSelection.CONFIGURED_LIST

        Dim TagsInBuffer As Integer = 0

        ' Called on every poll pass, so the temperature is logged once per read.
        If (mMercuryComm.GetCurrentTemperature(mTempDegreesC) = True) Then
            AppLogger.LogMsgUncond(LogLevel.Info, "Module Temp: {0}", mTempDegreesC.ToString())
        End If

        Try
            mMercuryComm.ClearTagBuffer()

            Succeeded = mMercuryComm.ReadTagMultipleWithData(AntennaIndex, C1G2.MemoryBank.TIDMemory, 0, DataLength, Timeout_ms, NumTagsRead)

            If (NumTagsRead > 0) Then
                'Pull the next available tag out of the buffers

                Do
                    Succeeded = mMercuryComm.GetTagsInBuffer(MetaDataFlags.Data Or MetaDataFlags.AntennaId Or MetaDataFlags.RSSI, TagsFound)
                    ' Succeeded is overwritten here, so after the loop it holds only the result of
                    ' the last buffer count query.
                    Succeeded = mMercuryComm.GetNumberTagsInBuffer(TagsInBuffer)
                    TagsRead.AddRange(TagsFound)
                Loop While (TagsInBuffer > 0)
            End If

            If Not Succeeded Then
                If (mMercuryComm.LastStatusCode <> MercuryComm.StatusCode.Successful) Then
                    RaiseEvent StatusChange(Me, CtrlState.Faulted)
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error: {0}", ex.Message)
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
        End Try

        RaiseEvent RFIDTagsRead(Me, TagsRead)

    End Sub

    ''' <summary>
    ''' Builds a word array with one leading word followed by the given data and writes it from word
    ''' 0 of the EPC bank to the single tag in range. The same single-tag checks and error messages
    ''' apply as in the EPCMemory overload.
    ''' </summary>
    Private Function WriteTag(ByVal TagDataToWriteValue() As UInt16, ByRef TagWritten() As UInt16, ByRef ErrMsg As String) As Boolean

        Dim Succeeded As Boolean = False
        Dim NumTagsRead As Byte
        Dim TagsFound As List(Of C1G2.RFIDTag)

        Try
            ' VB array bounds are inclusive, so this gives Length + 1 elements; 6 data words make
            ' a 7-word array with indices 0 to 6.
            TagWritten = New UInt16(TagDataToWriteValue.Length) {}
            ErrMsg = Nothing

            mMercuryComm.ClearTagBuffer()

            Succeeded = mMercuryComm.ReadTagMultiple(500, NumTagsRead)

            If (Succeeded = False) Then
                ErrMsg = "Reader Faulted"
                Return False

            ElseIf (NumTagsRead = 0) Then
                ErrMsg = "Could not find the tag to program."
                Return False

            ElseIf (NumTagsRead > 1) Then
                ErrMsg = "More than one tag is present.  Remove all but the tag to be programmed."
                Return False

            Else
                'Get the SGTIN-96

                TagsFound = Nothing

                Succeeded = mMercuryComm.GetTagsInBuffer(MetaDataFlags.None, TagsFound)

                If (Succeeded = False) Then
                    ErrMsg = "Could not retrieve the tag from the buffer."
                    Return False
                ElseIf ((TagsFound Is Nothing) OrElse (TagsFound.Count = 0)) Then
                    ErrMsg = "Could not retrieve the tag from the buffer."
                    Return False
                ElseIf (TagsFound.Count > 1) Then
                    ErrMsg = "More than one tag is present.  Remove all but the tag to be programmed."
                    Return False
                Else
                    TagWritten(0) = &H3000
                    For i As Integer = 1 To TagDataToWriteValue.Length
                        TagWritten(i) = TagDataToWriteValue(i - 1)
                    Next

                    ' For a rewrite, indices 4 to 6 are replaced with bytes 3 to 5 of the tag's
                    ' current EPC, widened to words; with 6 data words these overwrite data words
                    ' 3 to 5.
                    If mTagRewrite Then
                        TagWritten(4) = TagsFound(0).EPCBytes(3)
                        TagWritten(5) = TagsFound(0).EPCBytes(4)
                        TagWritten(6) = TagsFound(0).EPCBytes(5)
                    End If
                    Succeeded = mMercuryComm.C1G2WriteMemoryBank(1, C1G2.MemoryBank.EPCMemory, 0, TagWritten)
                    If (Succeeded = True) Then
                        Return True

                    Else
                        ErrMsg = "The tag was not programmed successfully."
                        Return False
                    End If
                End If

            End If


        Catch ex As Exception
            ErrMsg = "Program Error"
            Return False

        End Try

    End Function

    ''' <summary>
    ''' The write path used by StartWriteTag and StartReWriteTag. The write goes ahead only if a 500
    ''' ms inventory finds exactly one tag and the buffer returns exactly one. Every failure returns
    ''' False with a message for the caller.
    ''' </summary>
    Private Function WriteTag(ByVal TagData As EPCMemory, ByRef ErrMsg As String) As Boolean

        Dim Succeeded As Boolean = False
        Dim NumTagsRead As Byte

        Try
            ErrMsg = Nothing

            mMercuryComm.ClearTagBuffer()

            Succeeded = mMercuryComm.ReadTagMultiple(500, NumTagsRead)

            If (Succeeded = False) Then
                ErrMsg = "Reader Faulted"
                Return False

            ElseIf (NumTagsRead = 0) Then
                ErrMsg = "Could not find the tag to program."
                Return False

            ElseIf (NumTagsRead > 1) Then
                ErrMsg = "More than one tag is present.  Remove all but the tag to be programmed."
                Return False

            Else
                'Get the SGTIN-96

                Dim TagsFound As List(Of C1G2.RFIDTag) = Nothing

                Succeeded = mMercuryComm.GetTagsInBuffer(MetaDataFlags.None, TagsFound)

                If (Succeeded = False) Then
                    ErrMsg = "Could not retrieve the tag from the buffer."
                    Return False
                ElseIf ((TagsFound Is Nothing) OrElse (TagsFound.Count = 0)) Then
                    ErrMsg = "Could not retrieve the tag from the buffer."
                    Return False
                ElseIf (TagsFound.Count > 1) Then
                    ErrMsg = "More than one tag is present.  Remove all but the tag to be programmed."
                    Return False
                Else

                    ' The whole EPCMemory image is written from word 0 of the EPC bank. A rewrite
                    ' keeps words 4 to 6, the serial words, from the tag's current EPC.
                    Dim Words() As UInt16 = TagData.GetFullData()
                    If mTagRewrite Then Array.Copy(TagsFound(0).FullEPC, 4, Words, 4, 3)
                    ' This call passes no SelectFilter, so the single-tag checks above are what
                    ' tie the write to the tag that was read.
                    Succeeded = mMercuryComm.C1G2WriteMemoryBank(1, C1G2.MemoryBank.EPCMemory, 0, Words)

                    If (Succeeded = True) Then
                        Return True
                    Else
                        ErrMsg = "The tag was not programmed successfully."
                        Return False
                    End If
                End If

            End If
        Catch ex As Exception
            ErrMsg = "Program Error"
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Requires exactly one tag in range whose EPC hex string equals TagToKill. It then writes the
    ''' kill password into that tag and kills it, both through a select filter on its EPC. TagKilled
    ''' receives the tag's FullEPC only on success.
    ''' </summary>
    Private Function KillTag(ByVal TagToKill As String, ByRef TagKilled() As UInt16, ByRef ErrMsg As String) As Boolean

        Dim Succeeded As Boolean = False
        Dim NumTagsRead As Byte

        Try
            TagKilled = Nothing
            ErrMsg = Nothing

            mMercuryComm.ClearTagBuffer()

            Succeeded = mMercuryComm.ReadTagMultiple(500, NumTagsRead)

            If (Succeeded = False) Then
                ErrMsg = "Reader Faulted"
                Return False

            ElseIf (NumTagsRead = 0) Then
                ErrMsg = "Could not find the tag to program."
                Return False

            ElseIf (NumTagsRead > 1) Then
                ErrMsg = "More than one tag is present.  Remove all but the tag to be programmed."
                Return False

            Else
                'Make sure that the tag data collected is the tag to be killed. Also delete it from the buffer
                Dim TagsFound As List(Of C1G2.RFIDTag) = Nothing
                Dim FoundTag As C1G2.RFIDTag
                Dim MatchCriteria As SelectFilter = Nothing

                Succeeded = mMercuryComm.GetTagsInBuffer(MetaDataFlags.None, TagsFound)

                If (Succeeded = False) Then
                    ErrMsg = "Could not retrieve the tag from the buffer."
                    Return False

                ElseIf ((TagsFound Is Nothing) OrElse (TagsFound.Count = 0)) Then
                    ErrMsg = "Could not retrieve the tag from the buffer."
                    Return False
                ElseIf (TagsFound.Count > 1) Then
                    ErrMsg = "More than one tag is present.  Remove all but the tag to be programmed."
                    Return False
                Else
                    FoundTag = TagsFound(0)
                    ' This is an exact, case-sensitive string compare, so TagToKill must match
                    ' FullEPCHexString formatting.
                    If (FoundTag.FullEPCHexString <> TagToKill) Then
                        ErrMsg = "The Tag ID Read does not match the tag to be killed.  Aborting."
                        Return False
                    Else
                        ' The filter compares 112 bits of the EPC bank starting at bit 16 (&H10),
                        ' that is seven 16-bit words, against the bytes just read from the tag.
                        MatchCriteria = New SelectFilter(SelectContents.ByEPCMemoryBank, False, False, &H10, 112, FoundTag.FullEPCBytes)
                        ' In EPC Gen2 the kill password is held in the first two words of the
                        ' Reserved bank and a tag cannot be killed while it is zero, so it is
                        ' written first and then used by the kill command below.
                        Succeeded = mMercuryComm.C1G2WriteMemoryBank(0, C1G2.MemoryBank.Reserved, 0, MatchCriteria, KILL_PASSWORD_ARRAY, 500)
                        If (Succeeded = True) Then
                            Succeeded = mMercuryComm.C1G2KillTag(KILL_PASSWORD, MatchCriteria)
                            If (Succeeded = True) Then
                                TagKilled = FoundTag.FullEPC
                                Return True
                            Else
                                ErrMsg = "The tag was not killed successfully. Error Code: " & mMercuryComm.LastStatusCode
                                Return False
                            End If
                        Else
                            ErrMsg = "The tag was not killed successfully. Error Code: " & mMercuryComm.LastStatusCode
                            Return False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrMsg = "Program Error"
            Return False
        End Try
    End Function

#End Region

#End Region

    ''' <summary>
    ''' One mass-clear pass. It reads 6 units of TID data from every tag in range and keeps only
    ''' tags whose TID passes VerifySerializedTID. For each kept tag it then moves a TagRecord,
    ''' keyed by the TID hex string, from Read through WriteSuccess or WriteError to Verified,
    ''' writing a generated EPC and checking it on later passes.
    ''' </summary>
    Private Sub MassTagClearPoll()
        Const MemAdr As UInt32 = 0
        Const DataLen As Byte = 6
        Dim NumTagsRead As Byte
        Dim TagsRead As New List(Of C1G2.RFIDTag)
        Dim TagsFound As New List(Of C1G2.RFIDTag)
        Dim Succeeded As Boolean = False
        Dim TagsInBuffer As Integer = 0

        Try
            mMercuryComm.ClearTagBuffer()

            Succeeded = mMercuryComm.ReadTagMultipleWithData(ThingMagic.AntennaSelection.CONFIGURED_LIST,
                                                            C1G2.MemoryBank.TIDMemory, MemAdr, DataLen, ThreadSleep, NumTagsRead)
            If (NumTagsRead > 0) Then
                'Pull the next available tag out of the buffers

                Do
                    Succeeded = mMercuryComm.GetTagsInBuffer(
                        MetaDataFlags.Data Or MetaDataFlags.RSSI Or
                        MetaDataFlags.ReadCount,
                        TagsFound)

                    For Each t As C1G2.RFIDTag In TagsFound
                        ' Tags without a serialized TID are dropped here, so they are neither
                        ' reported nor written, since the write filter below matches on TID.
                        If TDS.Functions.VerifySerializedTID(t.TagData) Then
                            TagsRead.Add(t)
                        End If
                    Next

                    Succeeded = mMercuryComm.GetNumberTagsInBuffer(TagsInBuffer)

                Loop While (TagsInBuffer > 0)
            End If

            If Not Succeeded Then
                If (mMercuryComm.LastStatusCode <> MercuryComm.StatusCode.Successful) Then
                    RaiseEvent StatusChange(Me, CtrlState.Faulted)
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Error: {0}", ex.Message)
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
        End Try

        ' Raised with the filtered list before any writes, so listeners see each pass's tags even
        ' when writing fails.
        RaiseEvent RFIDTagsRead(Me, TagsRead)

        'See if anything new was read via the mass clear and if so update the Mass Tag Manager
        Dim ErrMsg As String = Nothing

        For Each Tag As C1G2.RFIDTag In TagsRead
            If (mMassTagMgr.ContainsKey(Tag.TagDataHexString) = False) Then
                ' Every newly seen tag uses up the next generated GRAI-96, even one that turns out
                ' to be Verified right away.
                Dim ReadTagRec As New TagRecord(Tag, GetNextUniqueRFIDTag())
                ' If the tag already carries the EPC it would be given, it is marked Verified and
                ' no write is made.
                If (ReadTagRec.RFIDTag.FullEPCHexString = ReadTagRec.NewTag.FullEPCHexString) Then
                    ReadTagRec.Status = TagRecord.TagStatus.Verified
                Else
                    ReadTagRec.Status = TagRecord.TagStatus.Read

                    If (WriteUniqueTag(ReadTagRec.RFIDTag.TagDataBytes, ReadTagRec.NewTag.FullEPC, ErrMsg)) Then
                        ReadTagRec.Status = TagRecord.TagStatus.WriteSuccess

                    Else
                        ReadTagRec.Status = TagRecord.TagStatus.WriteError
                    End If
                End If

                ' MassTagRead is raised on first sight whatever the outcome, then MassTagWriteResult
                ' for a successful write; a failure just leaves WriteError, which is retried on
                ' the next sighting.
                RaiseMassTagRead(ReadTagRec)
                If ReadTagRec.Status = TagRecord.TagStatus.WriteSuccess Then RaiseMassTagWriteResult(ReadTagRec)
                mMassTagMgr.UpsertTagRecord(ReadTagRec)

            Else
                'We've seen the tag before.
                Dim TagRec As TagRecord = mMassTagMgr(Tag.TagDataHexString)

                Select Case (TagRec.Status)
                    Case TagRecord.TagStatus.Verified
                        ' Continue For also skips the upsert below, so verified records are left
                        ' unchanged.
                        Continue For

                    Case TagRecord.TagStatus.Read
                        If (WriteUniqueTag(TagRec.RFIDTag.TagDataBytes, TagRec.NewTag.FullEPC, ErrMsg)) Then
                            TagRec.Status = TagRecord.TagStatus.WriteSuccess
                            RaiseMassTagWriteResult(TagRec)

                        Else
                            TagRec.Status = TagRecord.TagStatus.WriteError

                        End If

                    Case TagRecord.TagStatus.WriteSuccess

                        ' A successful write is only confirmed on a later pass, when the EPC read
                        ' back equals the generated EPC; then MassTagVerified is raised.
                        If (CType(Tag.EPCData, EPCMemory).Equals(CType(TagRec.NewTag.EPCData, EPCMemory))) Then
                            TagRec.Status = TagRecord.TagStatus.Verified
                            RaiseMassTagVerified(TagRec)

                        Else
                            'The tag was read but did not have the correct data, so rewrite it
                            TagRec.Status = TagRecord.TagStatus.WriteError

                            If (WriteUniqueTag(TagRec.RFIDTag.TagDataBytes, TagRec.NewTag.FullEPC, ErrMsg)) Then
                                TagRec.Status = TagRecord.TagStatus.WriteSuccess
                                RaiseMassTagWriteResult(TagRec)

                            Else
                                TagRec.Status = TagRecord.TagStatus.WriteError

                            End If
                        End If

                    Case TagRecord.TagStatus.WriteError
                        'Do the write all over again and hope for the best
                        If (WriteUniqueTag(TagRec.RFIDTag.TagDataBytes, TagRec.NewTag.FullEPC, ErrMsg)) Then
                            TagRec.Status = TagRecord.TagStatus.WriteSuccess
                            RaiseMassTagWriteResult(TagRec)

                        Else
                            TagRec.Status = TagRecord.TagStatus.WriteError

                        End If

                End Select

                ' Stores the updated status so the next pass continues from it.
                mMassTagMgr.UpsertTagRecord(TagRec)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Wraps the manager's next GRAI-96 in a new tag object; each call advances the manager.
    ''' </summary>
    Private Function GetNextUniqueRFIDTag() As C1G2.RFIDTag
        Dim NewTag As New C1G2.RFIDTag
        NewTag.EPCData = mMassTagMgr.GetNextGRAI96()
        Return NewTag
    End Function

    ''' <summary>
    ''' Writes TagDataToWriteValue from word 0 of the EPC bank of whichever tag matches TagToFind in
    ''' TID memory. On failure ErrMsg holds the module's last status message, or "Program Error"
    ''' after an exception.
    ''' </summary>
    Private Function WriteUniqueTag(ByVal TagToFind As Byte(), ByVal TagDataToWriteValue() As UInt16, ByRef ErrMsg As String) As Boolean
        Dim Retval As Boolean = False

        Try
            ErrMsg = Nothing
            mMercuryComm.ClearTagBuffer()

            ' Matches 96 bits (12 bytes) from TID address 0 against TagToFind, so the TID bytes
            ' passed in must be at least that long.
            Dim MatchCriteria As New SelectFilter(SelectContents.ByTIDMemoryBank, False, False, 0, 96, TagToFind)
            Retval = mMercuryComm.C1G2WriteMemoryBank(1, C1G2.MemoryBank.EPCMemory, 0, MatchCriteria, TagDataToWriteValue, 500)

            If (Retval = False) Then
                ErrMsg = mMercuryComm.LastStatusMessage
            End If

        Catch ex As Exception
            ErrMsg = "Program Error"
            Retval = False

        End Try

        Return Retval
    End Function

    Private Sub RaiseMassTagRead(ByVal TagRec As TagRecord)
        RaiseEvent MassTagRead(Me, TagRec)
    End Sub

    Private Sub RaiseMassTagWriteResult(ByVal TagRec As TagRecord)
        RaiseEvent MassTagWriteResult(Me, TagRec, True, "The tag was written successfully.")
    End Sub

    Private Sub RaiseMassTagVerified(ByVal TagRec As TagRecord)
        RaiseEvent MassTagVerified(Me, TagRec)
    End Sub

    ''' <summary>
    ''' Queries the bootloader version; on success it reports the reader information with
    ''' mReaderSerialNumber, and on failure it raises Faulted.
    ''' </summary>
    Private Sub GetBootLoaderVersion()
        If (mMercuryComm.GetBootLoaderVersion = False) Then
            RaiseEvent StatusChange(Me, CtrlState.Faulted)
        Else
            RaiseEvent ReaderInformationChange(Me, mMercuryComm.ReaderInfo, mReaderSerialNumber)
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so it only queues the event; the reset of events and state
    ''' happens on the controller thread.
    ''' </summary>
    Private Sub ProcessTimeOutTimerCallBack(ByVal s As Object)
        mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ProcessTimeout))
    End Sub

#Region " Shared Methods "

    ''' <summary>
    ''' Looks up an FTDI device by the reader's USB product id. SerialNumber is set only when a
    ''' device is found and is left untouched otherwise.
    ''' </summary>
    Public Shared Function DetectUSBReader(ByRef SerialNumber As String) As Boolean
        Dim Info As FTDI.DeviceInfo = Nothing

        FTDIUSBPort.FindByID(MercuryComm.FTDIUSB_PID, Info)

        If Info IsNot Nothing Then
            SerialNumber = Info.SerialNumber
        End If

        Return Info IsNot Nothing
    End Function
    ''' <summary>
    ''' Opens a throwaway connection at the library's default settings only to test for a reader,
    ''' and closes it again; any exception counts as not detected.
    ''' </summary>
    Public Shared Function DetectReader(ByVal ComPort As String) As Boolean
        Dim Mercury As MercuryComm
        Dim Detected As Boolean = False

        Mercury = New MercuryComm()

        Try
            Mercury.Connect(ComPort)
            Detected = Mercury.IsConnected

            Mercury.Disconnect()
            Mercury = Nothing

        Catch ex As Exception
            Detected = False

        End Try

        Return Detected

    End Function


#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Auto-reset signals set by the stop handlers and consumed by the matching WithWait method;
    ''' each signal releases exactly one wait and stays pending until one consumes it.
    ''' </summary>
    Protected mReadTagStopped As New AutoResetEvent(False)
    Protected mWriteTagStopped As New AutoResetEvent(False)
    Protected mKillTagStopped As New AutoResetEvent(False)
    Protected mMassTagClearStopped As New AutoResetEvent(False)

    ''' <summary>
    ''' Manual-reset job flags in the ThreadMain wait set; while set, their branch runs on every
    ''' loop pass until a stop or timeout resets them.
    ''' </summary>
    Protected mPollReaderEvent As New ManualResetEvent(False)
    Protected mMassTagClearEvent As New ManualResetEvent(False)
    Protected mWriteTagEvent As New ManualResetEvent(False)
    Protected mKillTagEvent As New ManualResetEvent(False)

    ''' <summary>
    ''' Created at each MassTagClearStart and used only by MassTagClearPoll.
    ''' </summary>
    Protected mMassTagMgr As MassTagWriteManager
    ''' <summary>
    ''' Created disabled with infinite due time and period; start events arm it once, and stops or
    ''' the timeout disarm it.
    ''' </summary>
    Protected mProcessTimeOutTimer As New System.Threading.Timer(AddressOf ProcessTimeOutTimerCallBack, Nothing, Timeout.Infinite, Timeout.Infinite)
    ''' <summary>
    ''' Default timeout for read, write and kill jobs; each Start method overwrites it with the
    ''' caller's value.
    ''' </summary>
    Protected mProcessTimeOut_ms As Integer = 20 * 1000  'in ms - default to 20 seconds

    ''' <summary>
    ''' Connection attempts try these rates in list order, so 9600 is tried first and 460800 last.
    ''' </summary>
    Protected BaudRateList As New List(Of UInteger)(New UInteger() {9600, 115200, 19200, 38400, 57600, 230400, 460800})

#End Region
End Class
