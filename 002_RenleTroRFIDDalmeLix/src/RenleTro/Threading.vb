Namespace Global.RenleTro.Threading

    ''' <summary>
    ''' Base of a class that does its work on one background thread. Start runs ThreadMain on a new
    ''' thread; ThreadMain watches ShutdownEvent and returns once it is set.
    ''' </summary>
    Public MustInherit Class ThreadManager

        ' How long Shutdown waits for ThreadMain to finish its clean-up.
        Private Const SHUTDOWN_WAIT_MS As Integer = 5000

        Private mThread As Global.System.Threading.Thread = Nothing
        Private mShutdownEvent As New Global.System.Threading.ManualResetEvent(False)

        Public MustOverride ReadOnly Property Name As String

        ''' <summary>
        ''' The body of the worker thread.
        ''' </summary>
        Protected MustOverride Sub ThreadMain()

        ''' <summary>
        ''' Set by Shutdown. It stays set until the next Start.
        ''' </summary>
        Protected ReadOnly Property ShutdownEvent As Global.System.Threading.ManualResetEvent
            Get
                Return Me.mShutdownEvent
            End Get
        End Property

        ''' <summary>
        ''' Starts ThreadMain on a new background thread named after Name. Does nothing while the
        ''' thread is still running.
        ''' </summary>
        Public Sub Start()
            If Me.mThread IsNot Nothing AndAlso Me.mThread.IsAlive Then Return

            Me.mShutdownEvent.Reset()
            Me.mThread = New Global.System.Threading.Thread(AddressOf Me.ThreadMain)
            Me.mThread.IsBackground = True
            Me.mThread.Name = Me.Name
            Me.mThread.Start()

        End Sub

        ''' <summary>
        ''' Asks ThreadMain to end. From another thread it then waits a while for the thread to
        ''' finish; from the worker thread itself (as L400Control does on a fatal connect error)
        ''' it only sets the event.
        ''' </summary>
        Public Sub Shutdown()
            Me.mShutdownEvent.Set()

            Dim Worker As Global.System.Threading.Thread = Me.mThread
            If Worker IsNot Nothing AndAlso Worker IsNot Global.System.Threading.Thread.CurrentThread Then
                Worker.Join(SHUTDOWN_WAIT_MS)
            End If

        End Sub

    End Class

End Namespace
