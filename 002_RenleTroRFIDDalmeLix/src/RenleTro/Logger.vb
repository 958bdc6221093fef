Namespace Global.RenleTro.Logger

    ''' <summary>
    ''' Message levels, most severe first. Names with the same value are the spellings the callers
    ''' use for one level. A logger set to a level writes LogMsg messages of that level and of the
    ''' more severe ones (LogError: errors only).
    ''' </summary>
    Public Enum LogLevel
        CriticalError = 0
        [Error] = 1
        ErrorLevel = 1
        Err = 1
        Exc = 1
        LogError = 1
        Warning = 2
        Info = 3
        Normal = 3
        Debug = 4
        Dbg = 4
    End Enum

    ''' <summary>
    ''' The application's log: every message goes to each logger added. Callable from any thread.
    ''' </summary>
    Public Class AppLogger

        Private Shared mLoggers As New List(Of FileLogger)

        Public Shared Sub Add(ByVal Logger As FileLogger)
            SyncLock mLoggers
                mLoggers.Add(Logger)
            End SyncLock
        End Sub

        Public Shared Sub Clear()
            SyncLock mLoggers
                mLoggers.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Written by each logger whose level lets the message's level through.
        ''' </summary>
        Public Shared Sub LogMsg(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
            Write(Level, False, FormatText(Format, Args))
        End Sub

        ''' <summary>
        ''' Written by every logger, whatever its level.
        ''' </summary>
        Public Shared Sub LogMsgUncond(ByVal Level As LogLevel, ByVal Format As String, ByVal ParamArray Args() As Object)
            Write(Level, True, FormatText(Format, Args))
        End Sub

        Private Shared Sub Write(ByVal Level As LogLevel, ByVal Uncond As Boolean, ByVal Text As String)
            SyncLock mLoggers
                For Each Logger As FileLogger In mLoggers
                    If Uncond OrElse Level <= Logger.Level Then Logger.Write(Level, Text)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' With no arguments the text is taken as it is, braces included. Arguments fill the {n}
        ''' places; a text without places gets them appended, as in ("Error in Save().", detail).
        ''' </summary>
        Private Shared Function FormatText(ByVal Format As String, ByVal Args() As Object) As String
            If Args Is Nothing OrElse Args.Length = 0 Then Return Format

            If Format.Contains("{0") Then Return String.Format(Format, Args)

            Return Format & " " & String.Join(" ", Args)

        End Function

    End Class

    ''' <summary>
    ''' Appends each message as one line to a log file of the day, Logs\Log_yyyyMMdd.txt in the
    ''' program's folder (the date is the one of the logger's creation).
    ''' </summary>
    Public Class FileLogger

        Private mLevel As LogLevel
        Private mFileName As String

        Public Sub New(ByVal Level As LogLevel)
            Me.mLevel = Level
            Me.mFileName = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", "Log_" & Now.ToString("yyyyMMdd") & ".txt")
        End Sub

        Public ReadOnly Property Level As LogLevel
            Get
                Return Me.mLevel
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return Me.mFileName
            End Get
        End Property

        Public Sub Write(ByVal Level As LogLevel, ByVal Text As String)
            Dim LevelName As String

            Select Case Level
                Case LogLevel.CriticalError : LevelName = "CRITICAL"
                Case LogLevel.Error : LevelName = "ERROR"
                Case LogLevel.Warning : LevelName = "WARNING"
                Case LogLevel.Info : LevelName = "INFO"
                Case Else : LevelName = "DEBUG"
            End Select

            Try
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Me.mFileName))
                IO.File.AppendAllText(Me.mFileName, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1,-8} {2}", Now, LevelName, Text) & Environment.NewLine)

            Catch ex As Exception
                ' A log that cannot be written must not break the caller.
                Diagnostics.Debug.WriteLine("FileLogger: " & ex.Message)

            End Try

        End Sub

    End Class

End Namespace
