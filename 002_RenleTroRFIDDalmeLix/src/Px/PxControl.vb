Imports System.Threading
Imports System.Collections.Generic

Imports RenleTro.Logger

Namespace Px
    ''' <summary>
    ''' Drives one reader from a single background thread. Callers only queue tasks or change the
    ''' scan flags, and the worker reads those fields on each pass of its loop. All three events are
    ''' raised on the worker thread, so handlers that touch UI must marshal back themselves.
    ''' </summary>
    Public Class PxControl

#Region "Constants"
        ''' <summary>
        ''' Wait in milliseconds on an idle pass. It is the loop's only pause; every other task goes
        ''' straight into the next pass.
        ''' </summary>
        Private Const ThreadSleep As Integer = 250
#End Region

#Region "Nested Enums"
        Public Enum ReaderTask As Byte
            Idle = 0    'close all communication
            Initializing = 1    'connect to reader
            C270Inventory = 2
            ISOInventory = 3
            C270AutoInventory = 4
            ISOAutoInventory = 5
            SetOutput = 6
            GetIO = 7
            GetReaderStatus = 8
            AutoScanning = 9
            ''' <summary>
            ''' Stopped and Errored are only passed to StatusChange; the class never queues them as
            ''' tasks.
            ''' </summary>
            Stopped = 254
            Errored = 255
        End Enum
#End Region

#Region "Thread Object Class"
        'defines a task/job to be given to the reader control thread
        Public Class ThreadTask
            Public InputsToMonitor As Byte
            Public OutputState As Boolean
            Public TimeOut As Integer = 0
            Public Task As ReaderTask

            Public Sub New()
                Task = ReaderTask.Idle
            End Sub
            Public Sub New(ByVal Task As ReaderTask)
                Me.Task = Task
            End Sub

        End Class
#End Region

#Region "Events"
        Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As PxControl, ByVal TagList As List(Of ULong))
        Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As PxControl, ByVal ReaderInfo As String)
        Public Delegate Sub StatusChangeDelegate(ByVal sender As PxControl, ByVal Status As ReaderTask)

        Public Event RFIDTagsRead As RFIDTagsReadDelegate
        Public Event StatusChange As StatusChangeDelegate
        Public Event ReaderInformationChange As ReaderInformationChangeDelegate
#End Region

#Region "Private/Protected Members"
        Private mIPAddress As String = "192.168.0.2"
        Private mIPPort As Integer = 4001
        Private mUserName As String = "root"
        Private mPassword As String = "<password>"
        Private WithEvents mP101 As New PxComm
        Private mComPort As String = "COM1"
        Private mControlName As String = "P101 Control"

        Private mCurrentTask As New ThreadTask
        Private mIsRunning As Boolean = False
        Private mIsConnected As Boolean = False
        Private mStopRequested As Boolean = False

        Private mC270AutoScanning As Boolean = False
        Private mISOAutoScanning As Boolean = False
        Private mAutoScanning As Boolean = False

        Private mPxControlThread As Thread

        Private mShutdownP101ControlThread As ManualResetEvent
        Private mInputLevelChangeEvent As ManualResetEvent
        Private mC270AutoScanEvent As ManualResetEvent
        Private mISOAutoScanEvent As ManualResetEvent
        Private mAutoScanEvent As ManualResetEvent

        Private mPxTasks As Queue(Of ThreadTask)
        ''' <summary>
        ''' One instance, reused for every mode switch the worker queues for itself.
        ''' </summary>
        Private mTask As New ThreadTask(ReaderTask.Idle)

        Private mInputsToMonitor As Byte = &H0

#End Region

#Region "Costructors"
        ''' <summary>
        ''' Only the queue and the input event exist after construction. The shutdown and scan
        ''' events are created on each Start.
        ''' </summary>
        Public Sub New()
            mPxTasks = New Queue(Of ThreadTask)
            mInputLevelChangeEvent = New ManualResetEvent(False)
        End Sub
        ''' <summary>
        ''' A control made with an address has no serial port: it connects over the network.
        ''' </summary>
        Public Sub New(ByVal IPAddress As String, ByVal Port As Integer, ByVal Name As String)
            Me.New()
            mComPort = Nothing
            mIPAddress = IPAddress
            mIPPort = Port
            mControlName = Name
        End Sub
        Public Sub New(ByVal IPAddress As String, ByVal IPPort As Integer, ByVal UserName As String, ByVal Password As String, ByVal Name As String)
            Me.New()
            mComPort = Nothing
            mIPAddress = IPAddress
            mIPPort = IPPort
            mUserName = UserName
            mPassword = Password
            mControlName = Name
        End Sub
        Public Sub New(ByVal ComPort As String, ByVal Name As String)
            Me.New()
            mControlName = Name
            mComPort = ComPort
        End Sub
#End Region

#Region "Properties"
        Public Property InputsToMonitor() As Byte
            Get
                Return mInputsToMonitor
            End Get
            Set(ByVal value As Byte)
                mInputsToMonitor = value
                ' The event is manual-reset, so it stays signalled after this until something
                ' resets it.
                mInputLevelChangeEvent.Set()
            End Set
        End Property
        Public Property IPAddress() As String
            Get
                Return mIPAddress
            End Get
            Set(ByVal value As String)
                mIPAddress = value
            End Set
        End Property
        Public Property IPPort() As Integer
            Get
                Return mIPPort
            End Get
            Set(ByVal value As Integer)
                mIPPort = value
            End Set
        End Property
        Public Property ComPort() As String
            Get
                Return mComPort
            End Get
            Set(ByVal value As String)
                mComPort = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return mControlName
            End Get
            Set(ByVal value As String)
                mControlName = value
            End Set
        End Property
        Public Property UserName() As String
            Get
                Return mUserName
            End Get
            Set(ByVal value As String)
                mUserName = value
            End Set
        End Property
        Public Property Password() As String
            Get
                Return mPassword
            End Get
            Set(ByVal value As String)
                mPassword = value
            End Set
        End Property
        Public ReadOnly Property IsRunning() As Boolean
            Get
                Return mIsRunning
            End Get
        End Property
        Public ReadOnly Property IsConnected() As Boolean
            Get
                Return mIsConnected
            End Get
        End Property
        Public ReadOnly Property CurrentTask() As ReaderTask
            Get
                Return mCurrentTask.Task
            End Get
        End Property
        ''' <summary>
        ''' Needs Start to have run first, because the event this signals is created there. While
        ''' set, the worker runs one C270 inventory on every loop pass.
        ''' </summary>
        Public Property C270AutoScanning() As Boolean
            Get
                Return mC270AutoScanning
            End Get
            Set(ByVal value As Boolean)
                mC270AutoScanning = value
                If mC270AutoScanning = True Then
                    mC270AutoScanEvent.Set()
                Else
                    mC270AutoScanEvent.Reset()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Needs Start first. While set, the worker runs one ISO inventory on every loop pass.
        ''' </summary>
        Public Property ISOAutoScanning() As Boolean
            Get
                Return mISOAutoScanning
            End Get
            Set(ByVal value As Boolean)
                mISOAutoScanning = value
                If mISOAutoScanning = True Then
                    mISOAutoScanEvent.Set()
                Else
                    mISOAutoScanEvent.Reset()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Needs Start first. When the worker picks its mode task, this flag is checked before the
        ''' C270 and ISO flags.
        ''' </summary>
        Public Property AutoScanning() As Boolean
            Get
                Return mAutoScanning
            End Get
            Set(ByVal value As Boolean)
                mAutoScanning = value
                If mAutoScanning = True Then
                    mAutoScanEvent.Set()
                Else
                    mAutoScanEvent.Reset()
                End If
            End Set
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Starts the background ISO control thread
        ''' </summary>
        ''' <remarks>Note: any tasks already in the task queue will still be executed</remarks>
        Public Sub Start(ByVal StartTask As ThreadTask)
            ' A Start while already running is ignored, including its StartTask.
            If Not mIsRunning Then
                If mPxTasks Is Nothing Then mPxTasks = New Queue(Of ThreadTask)
                mPxTasks.Enqueue(StartTask)
                ' New unsignalled events for each run, so a shutdown signal left by an earlier
                ' Stop does not end this thread on its first pass.
                ' The scan events follow the scan flags, which a Stop may have left set.
                mShutdownP101ControlThread = New ManualResetEvent(False)
                mISOAutoScanEvent = New ManualResetEvent(mISOAutoScanning)
                mC270AutoScanEvent = New ManualResetEvent(mC270AutoScanning)
                mAutoScanEvent = New ManualResetEvent(mAutoScanning)
                mPxControlThread = New Thread(AddressOf P101ControlThreadEntry)
                mPxControlThread.Name = "P101 Control: " & mControlName
                mPxControlThread.Start()
                ' The worker clears this again when its loop ends.
                mIsRunning = True
            End If
        End Sub
        Public Sub Start()
            Start(New ThreadTask(ReaderTask.Idle))
        End Sub
        ''' <summary>
        ''' Signals the internal control thread to stop, and returns immediately
        ''' </summary>
        Public Sub [Stop]()
            If Not mIsRunning Then
                Exit Sub
            End If
            ' Only the combined scan flag is cleared here. The C270 and ISO flags keep their
            ' values, unlike in StopWithWait.
            AutoScanning = False
            mStopRequested = True
            mShutdownP101ControlThread.Set()
        End Sub
        ''' <summary>
        ''' Signals the internal control thread to stop, and waits till it does
        ''' </summary>
        Public Sub StopWithWait()

            If Not mIsRunning Then
                Exit Sub
            End If
            AutoScanning = False
            ISOAutoScanning = False
            C270AutoScanning = False
            mStopRequested = True
            mShutdownP101ControlThread.Set()
            ' Blocks until the worker has disconnected and raised Stopped. Called from a handler
            ' of this class's events, it would join the worker thread to itself and never return.
            mPxControlThread.Join()

        End Sub
        ''' <summary>
        ''' Places a task in the control task queue
        ''' </summary>
        ''' <param name="Task">Task to be performed</param>
        Public Sub StartTask(ByVal Task As ThreadTask)
            ' Queued tasks are taken one per loop pass, in order. The worker uses the queue too.
            If mPxTasks IsNot Nothing Then
                SyncLock mPxTasks
                    mPxTasks.Enqueue(Task)
                End SyncLock
            End If
        End Sub
        ''' <summary>
        ''' Sets the state of all outputs
        ''' </summary>
        ''' <param name="OutputState">True to turn outputs on, False to turn them off</param>
        Public Sub SetOutput(ByVal OutputState As Boolean)
            Dim task As New ThreadTask(ReaderTask.SetOutput)
            task.OutputState = OutputState
            Me.StartTask(task)
        End Sub
        ''' <summary>
        ''' Detects if a reader is on the specified com port
        ''' </summary>
        ''' <param name="ComPort">Com port to connect to</param>
        ''' <param name="BaudRate">Baud rate of serial connection</param>
        ''' <returns>True if a reader was detected, false if not</returns>
        ''' <remarks>also serves as template for how to interact with this interface</remarks>
        Public Shared Function DetectReader(ByVal ComPort As String, Optional ByVal BaudRate As Integer = 115200) As Boolean
            ' Uses its own PxComm at the given baud rate, separate from any running control. Any
            ' exception counts as no reader found.
            Dim Found As Boolean = False

            Dim P101 As New PxComm
            Try
                P101.Connect(ComPort, BaudRate)
                If P101.IsConnected Then
                    If P101.UpdateReaderInfo = True Then
                        Found = True

                    Else
                        Found = False
                    End If
                Else
                    Found = False
                End If

                P101.Disconnect()
                P101 = Nothing
            Catch ex As Exception
                Found = False
            End Try

            Return Found
        End Function
#End Region

#Region "Private Methods"
        Private Sub P101ControlThreadEntry()
            Dim TimeCount As Integer = 0

            Try
                ' Each pass: reconnect if needed, run any signalled scans, take at most one queued
                ' task, run the current task, then queue the mode task that matches the scan
                ' flags.
                Do While Not mStopRequested
                    If mIsConnected = False Then
                        mCurrentTask.Task = ReaderTask.Initializing
                        ' A failed connect leaves mIsConnected False, so the next pass tries again
                        ' at once, with no delay between attempts.
                        P101InitEntry()

                    Else
                        'check for reader auto scans
                        If mC270AutoScanEvent.WaitOne(0, False) Then
                            C270InventoryThreadEntry()
                        End If
                        If mISOAutoScanEvent.WaitOne(0, False) Then
                            ISOInventoryThreadEntry()
                        End If
                        If mAutoScanEvent.WaitOne(0, False) Then
                            AutoScanThreadEntry()
                        End If

                        'execute a task if at least one is in the task queue
                        'and if it takes more than one cycle, nothing is done here
                        If mPxTasks.Count > 0 Then
                            ' The dequeued task stays current on later passes, so an inventory
                            ' task runs again on each pass until another task replaces it. Only
                            ' this thread dequeues; callers enqueue under the same lock.
                            SyncLock mPxTasks
                                mCurrentTask = mPxTasks.Dequeue
                            End SyncLock
                            'update that a new task has started
                            RaiseEvent StatusChange(Me, mCurrentTask.Task)
                        End If
                        'process current task
                        Select Case mCurrentTask.Task
                            Case ReaderTask.C270Inventory
                                C270InventoryThreadEntry()
                            Case ReaderTask.ISOInventory
                                ISOInventoryThreadEntry()
                            Case ReaderTask.GetReaderStatus
                                UpdateReaderInformationThreadEntry()
                            Case ReaderTask.SetOutput
                                mP101.SetIO(mCurrentTask.OutputState)

                            Case ReaderTask.Idle
                                ' Shutdown is also checked at the end of every pass. This wait
                                ' only adds the idle delay.
                                If mShutdownP101ControlThread.WaitOne(ThreadSleep, False) Then
                                    Exit Do
                                End If

                                TimeCount = TimeCount + 1
                                ' 20 idle passes of 250 ms each is about every 5 seconds. A failed
                                ' reader info query marks the link down, so the next pass
                                ' reconnects.
                                If TimeCount >= 20 Then
                                    If mP101.UpdateReaderInfo = False Then
                                        RaiseEvent StatusChange(Me, ReaderTask.Errored)
                                        mIsConnected = False
                                    End If
                                    TimeCount = 0
                                End If
                            ' Mode tasks do nothing here; the scanning itself is driven by the
                            ' events polled above.
                            Case ReaderTask.C270AutoInventory, _
                             ReaderTask.ISOAutoInventory, _
                             ReaderTask.AutoScanning
                        End Select
                        'process request to scan if needed
                        SyncLock mPxTasks
                            If mAutoScanning Then
                                If mCurrentTask.Task <> ReaderTask.AutoScanning Then
                                    mTask.Task = ReaderTask.AutoScanning
                                    mPxTasks.Enqueue(mTask)
                                End If
                            ElseIf mC270AutoScanning Then
                                If mCurrentTask.Task <> ReaderTask.C270AutoInventory Then
                                    mTask.Task = ReaderTask.C270AutoInventory
                                    mPxTasks.Enqueue(mTask)
                                End If
                            ElseIf mISOAutoScanning Then
                                If mCurrentTask.Task <> ReaderTask.ISOAutoInventory Then
                                    mTask.Task = ReaderTask.ISOAutoInventory
                                    mPxTasks.Enqueue(mTask)
                                End If
                            Else
                                'set it back to an idle task
                                If mCurrentTask.Task <> ReaderTask.Idle Then
                                    mTask.Task = ReaderTask.Idle
                                    mPxTasks.Enqueue(mTask)
                                End If
                            End If
                        End SyncLock

                    End If

                    ' Checked on every pass, so a Stop is seen even while a non-idle task keeps
                    ' the loop busy.
                    If mShutdownP101ControlThread.WaitOne(0, False) Then
                        Exit Do
                    End If
                Loop
            Catch ex As Exception
                ' Any exception ends the loop and the thread; nothing restarts it.
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                AppLogger.LogMsg(LogLevel.CriticalError, ex.Message)
            End Try

            mIsConnected = False
            mIsRunning = False
            ' Cleared so that a later Start can run a new loop.
            mStopRequested = False
            mP101.Disconnect()
            ' Raised last, after the reader has been disconnected.
            RaiseEvent StatusChange(Me, ReaderTask.Stopped)
        End Sub

        ''' <summary>
        ''' Connects at a fixed 38400 baud on mComPort, or to mIPAddress and mIPPort when there is no
        ''' serial port. RF is switched on only after reader info succeeds. The link counts as up
        ''' only if both steps succeed.
        ''' </summary>
        Private Sub P101InitEntry()
            Dim Output(0 To 7) As Boolean
            Dim Input(0 To 7) As Boolean
            Dim Result As Boolean = False

            'connect to the reader and turn on RF
            If mComPort Is Nothing Then mP101.ConnectEthernet(mIPAddress, mIPPort) Else mP101.Connect(mComPort, PxComm.DEFAULT_BAUD_RATE)
            Result = mP101.UpdateReaderInfo
            If Result = True Then
                RaiseEvent ReaderInformationChange(Me, mP101.ReaderIdentification & " : " & mP101.FirmwareVersion)
                Result = mP101.TurnRFOn
            End If

            If Result = True Then
                mIsConnected = True
            Else
                If mP101.LastStatusCode < 0 Then
                End If
            End If

        End Sub

        Private Sub AutoScanThreadEntry()
            Dim Tags As New List(Of ULong)
            Dim TagList As New List(Of ULong)
            Dim ok As Boolean

            Try

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.CriticalError, ex.Message)
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                mIsConnected = False
            End Try
            TagList.AddRange(Tags)

            'get all iso tags if we are connected
            If mIsConnected Then
                Try
                    ok = mP101.ISOInventory(Tags)
                    If ok = False Then
                        'if we couldn't get any tags and have and we aren't getting error None, disconnect
                        If mP101.LastStatusCode <> SRAD_ERROR.NONE Then
                            RaiseEvent StatusChange(Me, ReaderTask.Errored)
                            mIsConnected = False
                        End If
                    End If
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.CriticalError, ex.Message)
                    RaiseEvent StatusChange(Me, ReaderTask.Errored)
                    mIsConnected = False
                End Try
                TagList.AddRange(Tags)
            End If

            ' Raised even after an error, so listeners also receive empty lists.
            RaiseEvent RFIDTagsRead(Me, TagList)
        End Sub

        ''' <summary>
        ''' Runs one C270 inventory. A failed read with a non-zero status code marks the link down,
        ''' so the worker reconnects on the next pass. RFIDTagsRead is raised either way.
        ''' </summary>
        Private Sub C270InventoryThreadEntry()
            Dim Tags As New List(Of ULong)
            Dim ok As Boolean

            Try
                'run a single inventory
                ok = mP101.C270Inventory(Tags)
                If ok = False Then
                    'if we couldn't get any tags and have and we aren't getting error None, disconnect
                    If mP101.LastStatusCode <> SRAD_ERROR.NONE Then
                        RaiseEvent StatusChange(Me, ReaderTask.Errored)
                        mIsConnected = False
                    End If
                End If
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.CriticalError, ex.Message)
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                mIsConnected = False
            End Try

            RaiseEvent RFIDTagsRead(Me, Tags)
        End Sub

        ''' <summary>
        ''' Same handling as the C270 inventory, using the ISO command.
        ''' </summary>
        Private Sub ISOInventoryThreadEntry()
            Dim Tags As New List(Of ULong)
            Dim ok As Boolean

            Try
                'run a single inventory
                ok = mP101.ISOInventory(Tags)
                If ok = False Then
                    'if we couldn't get any tags and have and we aren't getting error None, disconnect
                    If mP101.LastStatusCode <> SRAD_ERROR.NONE Then
                        RaiseEvent StatusChange(Me, ReaderTask.Errored)
                        mIsConnected = False
                    End If
                End If
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.CriticalError, ex.Message)
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                mIsConnected = False
            End Try

            RaiseEvent RFIDTagsRead(Me, Tags)
        End Sub

        Private Sub UpdateReaderInformationThreadEntry()
            Dim Input(0 To 7) As Boolean
            Dim Output(0 To 7) As Boolean

            ' A failed query marks the link down, like a failed inventory.
            If mP101.UpdateReaderInfo = False Then
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                mIsConnected = False
            Else
                RaiseEvent ReaderInformationChange(Me, mP101.ReaderIdentification & " : " & mP101.FirmwareVersion)
            End If
        End Sub

#End Region

    End Class
End Namespace
