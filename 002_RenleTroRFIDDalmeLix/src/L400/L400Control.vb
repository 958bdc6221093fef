Imports RenleTro.Utility
Imports RenleTro.RFID.ISO15693
Imports RenleTro.Logger
Imports RenleTro.Threading

Imports System.Threading

Namespace L400

''' <summary>
''' Controller for one reader, run on a background thread. Callers only queue ControlCommands. Every
''' reader call and every event comes from ThreadMain, so event handlers run on that thread and not
''' on the caller's.
''' </summary>
Public Class L400Control
    Inherits ThreadManager

    Public Sub New()
        mL400Tasks = New Queue(Of ThreadTask)()
        mRFConfig = New RFConfiguration()
        mMuxConfig = Nothing
        mAutoScanEvent = New ManualResetEvent(False)
        mCommandQueue = New BlockingQueue(Of ControlCommands)(5)
        ' This event starts unset. While auto scanning it is set, so the WaitAny in ThreadMain
        ' returns at once and tags are polled about every 100 ms, paced by the ShutdownEvent wait.
        mPollBufferEvent = New ManualResetEvent(False)
    End Sub

    Public Sub New(ByVal IPAddress As String)
        Me.New()
        mIPAddress = IPAddress
    End Sub

    Public Sub New(ByVal IPAddress As String, ByVal RFConfig As RFConfiguration)
        Me.New(IPAddress)
        ' The configuration is copied, so later changes to the caller's object do not reach the
        ' reader.
        mRFConfig = New RFConfiguration(RFConfig)
    End Sub

    Public Sub New(ByVal IPAddress As String, ByVal MuxPattern As MuxPattern())
        Me.New(IPAddress)
        ' The array is stored as given, not copied. RF settings keep the defaults from New(), and
        ' both are sent to the reader by L400InitEntry.
        mMuxConfig = MuxPattern
    End Sub

#Region "Public Enums & Definitions"

    'Tasks that the reader can execute
    Public Enum ReaderTask As Byte
        Idle = &H0
        Initializing = &H1
        AutoInventory = &H4
        WriteTagData = &H5
        ICode1AutoInventory = &H6
        GetReaderStatus = &H8
        Stopped = &HFE
        Errored = &HFF
    End Enum

    Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As L400Control, ByVal TagList As List(Of TagEvent))
    Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As L400Control, ByVal ReaderInfo As SystemInformation)
    Public Delegate Sub StatusChangeDelegate(ByVal sender As L400Control, ByVal Status As ReaderTask)

    'The synchronous events that are made public by this class
    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate

    'I need to rely on the Gen2 implementation in order to derive. Base the param name off of gen-2 specifications.
    Public Class ThreadTask
        Public DataToWrite As Byte()
        Public WriteOptionFlag As Boolean
        Public UID As Byte() = Nothing
        Public Task As ReaderTask = ReaderTask.Idle

        Public Sub New()
            'nothing
        End Sub
        Public Sub New(ByVal Task As ReaderTask)
            Me.Task = Task
        End Sub
    End Class
#End Region

#Region "Constants"
    Private Const ThreadSleep As Integer = 250
    Private Const CLASS_NAME As String = "L400 Control"
    Private Const MIN_WAKEUP_INTERVAL_MS As Integer = 10000
    Private Const MAX_WAKEUP_INTERVAL_MS As Integer = 60000
    Private Const DEFAULT_WAKEUP_INTERVAL_MS As Integer = 10000    'This value works for get tags and connection checks
#End Region

#Region "Class Variables"
    ''' <summary>
    ''' This is the WaitAny timeout in ThreadMain. If no handle is signalled within it (10000 ms by
    ''' default), a SystemGetInformation call is made as a connection check.
    ''' </summary>
    Private mWakeupInterval As Integer = DEFAULT_WAKEUP_INTERVAL_MS

    Private mL400 As L400Comm = New L400Comm
    Private mIPAddress As String = "192.168.0.31"
    Private mErrorCode As Integer
    Private mErrorMessage As String

    Private mRFConfig As RFConfiguration
    Private mMuxConfig As MuxPattern()

    Private mCurrentTask As New ThreadTask()
    Private mCommandQueue As BlockingQueue(Of ControlCommands)
    Private mIsConnected As Boolean = False
    Private mAutoScanning As Boolean = False
    Private mL400ControlThread As Thread
    Private mAutoScanEvent As ManualResetEvent
    Private mPollBufferEvent As ManualResetEvent

    'Keep track of all tasks enqueued for the NFC device
    Private mL400Tasks As Queue(Of ThreadTask)
    Private mTask As ThreadTask = New ThreadTask(ReaderTask.Idle)
#End Region

#Region "Public Properties"

    Public Property RFConfig() As RFConfiguration
        Get
            Return mRFConfig
        End Get
        Set(ByVal value As RFConfiguration)
            mRFConfig = value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return mIPAddress
        End Get
        Set(ByVal value As String)
            ' A changed address clears mIsConnected, so the worker reconnects to the new address
            ' on its next pass. Setting the same value keeps the current connection.
            If value <> mIPAddress Then
                mIPAddress = value
                mIsConnected = False
            End If
        End Set
    End Property

    Public ReadOnly Property LastErrorCode() As Integer
        Get
            Return mErrorCode
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage() As String
        Get
            Return mErrorMessage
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
    ''' The setter only queues a command. The getter changes only after the worker has processed it
    ''' and both reader calls succeed, so a read straight after setting can still return the old
    ''' value.
    ''' </summary>
    Public Property AutoScanning() As Boolean
        Get
            Return mAutoScanning
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                mCommandQueue.Enqueue(ControlCommands.AutoScanStart)
            Else
                mCommandQueue.Enqueue(ControlCommands.AutoScanStop)
            End If
        End Set
    End Property

    ''' <summary>
    ''' True connects through the reader's USB port, seen as a serial port, instead of Ethernet. Read
    ''' at each (re)connect.
    ''' </summary>
    Public Property UseUSB() As Boolean

    Public ReadOnly Property L400Comm() As L400Comm
        Get
            Return mL400
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return CLASS_NAME
        End Get
    End Property

#End Region

#Region "Public Methods"

#End Region

#Region "Private Methods"
    Public Enum ControlCommands
        AutoScanStart = 0
        AutoScanStop = 1
        EventPoll = 2
        GetReaderStatus = 3
    End Enum

    ''' <summary>
    ''' Start and stop do nothing when already in the requested state. mAutoScanning and
    ''' StatusChange change only when both reader calls succeed.
    ''' </summary>
    Private Sub ProcessCommandQueue(ByVal CMD As ControlCommands)
        Select Case CMD
            Case ControlCommands.AutoScanStart
                'if the RFID reader is not auto scanning
                If Not mAutoScanning Then
                    'power it on, and see if we can start a read
                    If mL400.TurnRFOn() Then
                        If mL400.ReadStart() Then
                            mAutoScanning = True

                            RaiseEvent StatusChange(Me, ReaderTask.AutoInventory)
                            ' Setting this makes the WaitAny in ThreadMain return at once, so tag
                            ' polling continues without waiting for the wakeup interval.
                            mPollBufferEvent.Set()          'Set the buffer event
                        End If
                    End If
                End If
            Case ControlCommands.AutoScanStop
                ' This is reset before the stop calls, so polling stops pacing the loop even if
                ' stopping the reader fails.
                mPollBufferEvent.Reset()
                If mAutoScanning Then
                    If mL400.ReadStop() Then
                        If mL400.TurnRFOff() Then
                            mAutoScanning = False

                            RaiseEvent StatusChange(Me, ReaderTask.Idle)
                        End If
                    End If
                End If
            Case ControlCommands.EventPoll
                GetTagsThreadEntry()
            Case ControlCommands.GetReaderStatus
                UpdateReaderInformationThreadEntry()
        End Select
    End Sub

    'Handle Thread Main - use Mutex hey? But we're working with only one thread
    Protected Overrides Sub ThreadMain()
        ' Each pass reconnects if needed, or else drains queued commands and polls tags while
        ' scanning. It then waits up to 100 ms for shutdown and up to mWakeupInterval for any
        ' handle. An exception raises Errored and the loop goes on.
        Dim DelayLoop As Integer = 0
        Dim ShutDownRequested As Boolean = False
        ' Only a timeout is tested on the WaitAny result, so the order of these handles does not
        ' change behaviour.
        Dim WaitHandles() As WaitHandle = New WaitHandle() {ShutdownEvent, mCommandQueue.WaitDequeue, mPollBufferEvent}

        Do
            Try
                'If the interface is not connected to the device, issue a connect command to the L400.
                If mIsConnected = False Then
                    L400InitEntry()
                Else
                    'Otherwise, process all the commands in queue.
                    While Not mCommandQueue.IsEmpty
                        ' Commands are processed only while connected. Queued commands wait
                        ' through any number of reconnect attempts.
                        ProcessCommandQueue(mCommandQueue.Dequeue)
                    End While

                    'If the L400 is auto scanning, poll for tags. The Timeout below breaks this loop
                    If mAutoScanning Then
                        GetTagsThreadEntry()
                    End If
                End If

                If ShutdownEvent.WaitOne(100, False) = True Then
                    'This thread is being shutdown. Stopping reading if autoscanning. Then kill thread.
                    If mAutoScanning Then
                        mPollBufferEvent.Reset()
                        mL400.ReadStop()
                        mL400.TurnRFOff()
                    End If

                    ShutDownRequested = True

                Else
                    ' While scanning, the poll event stays set and this never times out, so the
                    ' connection check only runs when idle.
                    If WaitHandle.WaitAny(WaitHandles, mWakeupInterval, False) = WaitHandle.WaitTimeout Then
                        If mL400.SystemGetInformation() = False Then
                            mErrorCode = CInt(mL400.LastStatusCode)
                            mErrorMessage = mL400.LastStatusMessage
                            'Ok, if this failed - then class the reader as disconnected and issue a status
                            RaiseEvent StatusChange(Me, ReaderTask.Errored)
                            ' Clearing this makes the next pass call L400InitEntry again.
                            mIsConnected = False
                        End If
                    End If
                End If
            Catch ex As Exception
                'Attempt restart ...
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
                AppLogger.LogMsg(LogLevel.ErrorLevel, "L400Control: Exception in ThreadMain: {0}", ex.Message)
            End Try
        Loop While ShutDownRequested = False

        ' Cleanup asks the reader for its state instead of trusting mAutoScanning. If the reading
        ' query fails, the RF state is checked instead.
        mIsConnected = False

        'Wrap up whatever state we were in...
        'Ensure that we are not auto-scanning
        Dim Listening As New Boolean
        If mL400.ReadIsReading(Listening) Then
            If Listening Then
                mL400.ReadStop()
                mL400.TurnRFOff()
            End If
        ElseIf mL400.RFIsOn(Listening) Then
            If Listening Then
                mL400.TurnRFOff()
            End If
        End If
        mL400.Disconnect()

        'Notify that we have shutdown
        RaiseEvent StatusChange(Me, ReaderTask.Stopped)
    End Sub

    ''' <summary>
    ''' Each step runs only if every earlier one succeeded. A failed connect is caught by the
    ''' SystemGetInformation call that follows, which ends the chain.
    ''' </summary>
    Private Sub L400InitEntry()
        Dim Status As Boolean = False
        Dim Reading As Boolean = False
        Dim Mode As LCDMode
        Dim ReadMode As ReadModeMask = ReadModeMask.None

        RaiseEvent StatusChange(Me, ReaderTask.Initializing)

        If mL400.IsConnected Then
            mL400.Disconnect()
        End If

        '1. Ethernet connect to the device
        If UseUSB Then
            ' Over USB the reader is a serial port: the first port that answers as an L400 is used.
            For Each Port As String In System.IO.Ports.SerialPort.GetPortNames()
                If DetectReader(Port) Then mL400.ConnectSerial(Port, L400Comm.DEFAULT_BAUD_RATE) : Exit For
            Next
        Else
            mL400.ConnectEthernet(mIPAddress, L400Comm.DEFAULT_TCP_IP_PORT)
        End If
        If mL400.IsConnected = False Then
            'Log the error
        End If

        '2. Get the system information
        Status = mL400.SystemGetInformation()
        If Status Then
            RaiseEvent ReaderInformationChange(Me, mL400.ReaderSystemInformation)
        End If

        'If system information un-retrievable, we will kill the connection?
        '(changes states above)

        '3. Set or verify the LCD state
        If Status Then
            Status = mL400.LCDGetMode(Mode)
        End If

        ' The LCD is rewritten only when it is not already in user message mode, so reconnects do
        ' not redraw it.
        If Status AndAlso Not Mode = LCDMode.UserMessage Then
            If Status Then Status = mL400.LCDSetMode(LCDMode.UserMessage)
            If Status Then Status = mL400.LCDDisplayMessage(LCDLine.FirstLine, "Powered By")
            If Status Then Status = mL400.LCDDisplayMessage(LCDLine.SecondLine, " RenleTro")
        End If

        '4. Turn off any active reads and RF
        If Status Then Status = mL400.ReadIsReading(Reading)

        If Status AndAlso Reading Then
            Status = mL400.ReadStop()
        End If

        ' The RF-off result is ignored. The mux patterns are then cleared so they do not pile up
        ' with the ones added below on each reconnect.
        If Status Then mL400.TurnRFOff()


        '5. Reset the Mux
        If Status Then Status = mL400.MuxClearPatterns()

        'Set the RF Setting If It Is Needed
        If Status Then
            ' If RFConfig was set to Nothing, no RF configuration is sent.
            If mRFConfig IsNot Nothing Then
                Status = mL400.RFSetConfig(mRFConfig)
            End If
        End If

        'Set the Mux Patterns for multiplexing
        If Status Then
            If mMuxConfig IsNot Nothing Then
                For Each Mux As MuxPattern In mMuxConfig
                    Status = mL400.MuxAddPattern(Mux)
                    ' The first failing pattern stops the loop and, through Status, the rest of
                    ' initialisation.
                    If Not Status Then Exit For
                Next

                'Finally - Enable the multiplexing feature. This is necessary or else the multiplexing feature will be ignored
                ReadMode = ReadMode Or ReadModeMask.Multiplexer
            End If
        End If

        '6. Set the flags for read mode
        If Status Then Status = mL400.EventSetMask(TagEventMask.TagNew)
        ' ReadMode stays None unless mux patterns were given.
        If Status Then Status = mL400.ReadSetModeMask(ReadMode)

        '7. Set the default behavior for different tag types
        If Status Then Status = mL400.TagSetParam(TagType.C370, 2, 1)         'Get ID Bytes
        If Status Then Status = mL400.TagSetParam(TagType.C370, 3, 0)         'Do Not Auto Read After Write
        If Status Then Status = mL400.TagSetParam(TagType.C370, 0, 0)         'Verify Written Data
        If Status Then Status = mL400.TagSetParam(TagType.C370, 1, 6)         'Auto retry count

        ' Any failing TagSetParam skips all later ones and leaves mIsConnected False, so the whole
        ' initialisation is retried on the next pass.
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 10, 0)    'Return ID instead of Memory Location
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 8, &HFFFF)    'Get All the Bytes
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 6, 4)         'Verify Written Data
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 7, 28)        'Auto retry count
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 9, 0)     'Do Not AutoRead After Write
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 4, 1)     'Read ID Bytes
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 3, 0)     'Get Numbers of Blocks
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 0, 1)     'Business Protocol
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 1, 1)     'Use Retries
        If Status Then Status = mL400.TagSetParam(TagType.ISO15693, 11, 0)     'Clear Registers After Inventory

        If Status Then Status = mL400.TagSetParam(TagType.C270, 3, 0)         'Read ID Bytes
        If Status Then Status = mL400.TagSetParam(TagType.C270, 0, 1)         'Business Protocol
        If Status Then Status = mL400.TagSetParam(TagType.C270, 2, 0)         'Verify Written Data
        If Status Then Status = mL400.TagSetParam(TagType.C270, 4, 0)         'Auto Read After Write
        If Status Then Status = mL400.TagSetParam(TagType.C270, 5, 2)         'Auto retry count
        If Status Then Status = mL400.TagSetParam(TagType.C270, 1, 16)         'Normal Inventory

        If Status Then
            'Kick message to the UI thread to indicate we have been connected
            mIsConnected = True
            RaiseEvent StatusChange(Me, ReaderTask.Idle)
            ' Reading was stopped above: a reconnect while auto scanning starts it again.
            If mAutoScanning Then mAutoScanning = False : ProcessCommandQueue(ControlCommands.AutoScanStart)
        Else
            ' Only a negative status code calls Shutdown. Any other failure leaves mIsConnected
            ' False and is retried by ThreadMain after its wait.
            If mL400.LastStatusCode < 0 Then
                'Shutdown connection and unload resources
                Shutdown()
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A poll that returns False with an OKAY status is not treated as an error. RFIDTagsRead is
    ''' raised on every call, with an empty list after a failure or exception.
    ''' </summary>
    Private Sub GetTagsThreadEntry()
        Dim Tags As New List(Of TagEvent)

        Try
            ' Tags are filled by EventsPoll.
            If mL400.EventsPoll(Tags, False) = False Then
                'One would assume one of these could generate a kind of error state...
                If mL400.LastStatusCode <> StatusCodes.OKAY Then
                    'Ok, if this failed - then class the reader as disconnected and issue a status
                    RaiseEvent StatusChange(Me, ReaderTask.Errored)
                    mIsConnected = False
                End If
            End If
        Catch ex As Exception
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
            AppLogger.LogMsg(LogLevel.ErrorLevel, "L400Control: Exception in GetTagsThreadEntry: {0}", ex.Message)
        End Try

        'Guaranteed to issue the callback, even without tags!
        RaiseEvent RFIDTagsRead(Me, Tags)

    End Sub

    ''' <summary>
    ''' A failed information request marks the reader disconnected so ThreadMain reconnects.
    ''' </summary>
    Private Sub UpdateReaderInformationThreadEntry()
        If Not mL400.SystemGetInformation() Then

            'Ok, if this failed - then class the reader as disconnected and issue a status
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        Else
            RaiseEvent ReaderInformationChange(Me, mL400.ReaderSystemInformation)
        End If

    End Sub

    ''' <summary>
    ''' Detect if an L400 reader is connected to the specified serial port
    ''' </summary>
    Public Shared Function DetectReader(ByVal ComPort As String, Optional ByVal BaudRate As Integer = L400Comm.DEFAULT_BAUD_RATE) As Boolean
        ' This uses its own serial connection, independent of any instance. Any exception gives
        ' False.
        Dim Result As Boolean = False
        Dim Probe As New L400Comm
        Try
            Probe.ConnectSerial(ComPort, BaudRate)
            If Probe.IsConnected Then
                If Probe.SystemGetInformation() Then
                    Result = True
                Else
                    Result = False
                End If
            Else
                Result = False
            End If
            Probe.Disconnect()
            Probe = Nothing
        Catch ex As Exception
            Result = False
            If Probe IsNot Nothing Then Probe.Disconnect()
        End Try
        Return Result
    End Function

#End Region

End Class

End Namespace
