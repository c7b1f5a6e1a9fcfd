Imports System.Collections.Concurrent
Imports System.Threading
Imports RenleTro.FTDI
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic

''' <summary>
''' Test helper: an M5eControl started on the attached stand-in reader, as the windows start it,
''' with the events it raises collected for the test to wait on. The module runs at 9600 baud, the
''' first rate the control tries.
''' </summary>
Public NotInheritable Class ControlledReader
    Implements IDisposable

    Public ReadOnly Attached As AttachedReaders
    Public WithEvents Control As New M5eControl
    Public ReadOnly TagBatches As New BlockingCollection(Of List(Of C1G2.RFIDTag))
    Public ReadOnly WriteResults As New BlockingCollection(Of Tuple(Of Boolean, EPCMemory, String))
    Public ReadOnly KillResults As New BlockingCollection(Of Tuple(Of Boolean, String))
    Public ReadOnly MassRecords As New BlockingCollection(Of TagRecord)
    Public ReadOnly FlashReports As New BlockingCollection(Of Tuple(Of Integer, String))
    Public ReadOnly States As New BlockingCollection(Of M5eControl.CtrlState)
    Private ReadOnly mReady As New ManualResetEvent(False)

    Public Sub New(ByVal ParamArray TagLines() As String)
        Me.New(Nothing, TagLines)
    End Sub

    ''' <summary>
    ''' Setup changes the control before it starts.
    ''' </summary>
    Public Sub New(ByVal Setup As Action(Of M5eControl), ByVal ParamArray TagLines() As String)
        Attached = New AttachedReaders(True, 9600, TagLines)
        Control.SerialNumber = Attached.ReaderSerial
        If Setup IsNot Nothing Then Setup(Control)
        Control.Start()
        If Not mReady.WaitOne(20000) Then Throw New TimeoutException("The reader did not connect.")
    End Sub

    ''' <summary>
    ''' The next item an event put in Events, or Nothing after 10 s.
    ''' </summary>
    Public Shared Function NextOf(Of T)(ByVal Events As BlockingCollection(Of T)) As T
        Dim Item As T = Nothing
        Events.TryTake(Item, 10000)
        Return Item
    End Function

    ''' <summary>
    ''' Stops the control and connects to its module directly at Baud.
    ''' </summary>
    Public Function TakeOver(ByVal Baud As Integer) As MercuryComm
        Control.ShutdownWithWait(5000)
        Dim Reader As New MercuryComm
        Reader.Connect(New FTDIUSBConnection(Attached.ReaderSerial, Baud, FTDI.Data_Bits.BITS_8, FTDI.Parity.NONE, FTDI.Stop_Bits.STOP_BITS_1))
        Return Reader
    End Function

    Private Sub OnInformation(ByVal sender As M5eControl, ByVal Info As ReaderInformation, ByVal Serial As String) Handles Control.ReaderInformationChange
        mReady.Set()
    End Sub

    Private Sub OnTags(ByVal sender As M5eControl, ByVal Tags As List(Of C1G2.RFIDTag)) Handles Control.RFIDTagsRead
        TagBatches.Add(Tags)
    End Sub

    Private Sub OnWrite(ByVal sender As M5eControl, ByVal Status As Boolean, ByVal Written As EPCMemory, ByVal Message As String) Handles Control.WriteDataResponse
        WriteResults.Add(Tuple.Create(Status, Written, Message))
    End Sub

    Private Sub OnKill(ByVal sender As Object, ByVal Killed() As UInt16, ByVal Status As Boolean, ByVal Message As String) Handles Control.KillTagResponse
        KillResults.Add(Tuple.Create(Status, Message))
    End Sub

    Private Sub OnMass(ByVal sender As Object, ByVal Record As TagRecord) Handles Control.MassTagRead, Control.MassTagVerified
        MassRecords.Add(Record)
    End Sub

    Private Sub OnMassWrite(ByVal sender As Object, ByVal Record As TagRecord, ByVal Status As Boolean, ByVal Message As String) Handles Control.MassTagWriteResult
        MassRecords.Add(Record)
    End Sub

    Private Sub OnState(ByVal sender As M5eControl, ByVal State As M5eControl.CtrlState) Handles Control.StatusChange
        States.Add(State)
    End Sub

    Private Sub OnFlash(ByVal Percent As Integer, ByVal Message As String) Handles Control.FlashingFWStatus
        FlashReports.Add(Tuple.Create(Percent, Message))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Control.ShutdownWithWait(5000)
        Attached.Dispose()
    End Sub
End Class
