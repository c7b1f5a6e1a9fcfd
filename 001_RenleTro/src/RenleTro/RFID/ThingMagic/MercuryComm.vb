Imports System.Runtime.InteropServices

Namespace RenleTro.RFID.ThingMagic


Partial Public Class MercuryComm
#Region " Implements IDisposable "
    Implements IDisposable

#Region " IDisposable Support "
    '  Do not change or add Overridable to these methods.
    '  Put cleanup code in Dispose(ByVal disposing As Boolean).
    Private mDisposed As Boolean        ' To detect redundant calls

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">Indicates whether the method was called by application code
    ''' or by the runtime garbage collector.</param>
    ''' <remarks>
    ''' <para>
    ''' Only <paramref name="disposing"/>=True will guarantee execution of code in this method.
    ''' This method follows the recommended implementation
    ''' provided by Microsoft, for ensuring that resources are disposed and that this code
    ''' is executed once and only once.
    ''' </para>
    ''' <para>
    ''' When <paramref name="disposing"/> is True, then this method was called directly (or
    ''' indirectly) by application code.  When <paramref name="disposing"/> is False, it is
    ''' called by the run-time from inside the finalizer and should not reference other
    ''' objects. Only unmanaged resources can be disposed in this case.
    ''' </para>
    ''' </remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes repeated Dispose calls do nothing, so the protocol object is released at
        ' most once.
        If Not Me.mDisposed Then
            If disposing Then
                ' Only the managed protocol object is released, and only on the application-code
                ' path, because from the finalizer it may already have been collected.
                If Not mProtocol Is Nothing Then mProtocol.Dispose()
            End If
        End If
        ' This is set outside the disposing check, so a finalizer-path call also marks the object
        ' disposed.
        mDisposed = True
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <remarks>
    ''' See Dispose( disposing As Boolean ) for extended information.
    ''' </remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Cleanup has already run, so the runtime has no finalizer work left for this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' TxCmdRxRsp waits this long for a reply when a command passes no timeout of its own.
    ''' </summary>
    Private Const DefaultResponseTimeout_ms As Integer = 2500
    Public Const FTDIUSB_PID As UInteger = &H403A629UI

End Class

End Namespace
