Namespace RenleTro.Logger

    Public Enum LogLevel
        Verbose
        Debug
        Info
        Warning
        Failure
        [Error]
        EXCEPT
    End Enum

    ''' <summary>
    ''' A sink for log lines; it takes the lines at its Level and above.
    ''' </summary>
    Public MustInherit Class LoggerBase
        Public Level As LogLevel

        Protected Sub New(ByVal Level As LogLevel)
            Me.Level = Level
        End Sub

        Public MustOverride Sub Write(ByVal Level As LogLevel, ByVal Message As String)

        Protected Shared Function FormatLine(ByVal Level As LogLevel, ByVal Message As String) As String
            Return String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}", DateTime.Now, Level, Message)
        End Function
    End Class

    ''' <summary>
    ''' Writes to the debugger's output.
    ''' </summary>
    Public Class DebugLogger
        Inherits LoggerBase

        Public Sub New(ByVal Level As LogLevel)
            MyBase.New(Level)
        End Sub

        Public Overrides Sub Write(ByVal Level As LogLevel, ByVal Message As String)
            Diagnostics.Debug.WriteLine(FormatLine(Level, Message))
        End Sub
    End Class

    ''' <summary>
    ''' Appends to a log file named after the program, beside the program.
    ''' </summary>
    Public Class FileLogger
        Inherits LoggerBase

        Public ReadOnly FileName As String

        Public Sub New(ByVal Level As LogLevel)
            MyBase.New(Level)
            Dim Program As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), GetType(FileLogger).Assembly)
            FileName = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Program.GetName().Name & ".log")
        End Sub

        Public Overrides Sub Write(ByVal Level As LogLevel, ByVal Message As String)
            SyncLock Me
                IO.File.AppendAllText(FileName, FormatLine(Level, Message) & Environment.NewLine)
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' The program's log: every line goes to each sink added, and LogMsg only to the sinks whose
    ''' level it reaches.
    ''' </summary>
    Public NotInheritable Class AppLogger
        Private Shared ReadOnly mLoggers As New List(Of LoggerBase)

        Private Sub New()
        End Sub

        Public Shared Sub Add(ByVal Logger As LoggerBase)
            SyncLock mLoggers
                mLoggers.Add(Logger)
            End SyncLock
        End Sub

        Public Shared Sub Clear()
            SyncLock mLoggers
                mLoggers.Clear()
            End SyncLock
        End Sub

        Public Shared Sub LogMsg(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
            Log(False, Level, Format, Args)
        End Sub

        ''' <summary>
        ''' Written to every sink whatever its level.
        ''' </summary>
        Public Shared Sub LogMsgUncond(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
            Log(True, Level, Format, Args)
        End Sub

        Private Shared Sub Log(ByVal Unconditional As Boolean, ByVal Level As LogLevel, ByVal Format As String, ByVal Args() As Object)
            Dim Message As String = If(Args Is Nothing OrElse Args.Length = 0, Format, String.Format(Format, Args))
            SyncLock mLoggers
                For Each Logger As LoggerBase In mLoggers
                    If Unconditional OrElse Level >= Logger.Level Then Logger.Write(Level, Message)
                Next
            End SyncLock
        End Sub
    End Class

End Namespace
