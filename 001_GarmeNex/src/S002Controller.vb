' Runs an S002 RFID reader from one background loop in ThreadMain. Callers post commands into a
' blocking queue, and the AutoScanning setter is the public way in. Each pass of the loop connects
' the reader if needed, drains the queue, and runs one ISO inventory while auto-scan is on. It
' raises events for tags, status and reader information. The loop sleeps on the shutdown event,
' the queue's dequeue handle and the auto-scan event. A quiet period of mWakeupInterval ms
' triggers a reader-info refresh that doubles as a link check. Any read failure clears
' mIsConnected, so the next pass re-runs S00xInitEntry.
Imports RenleTro.RFID.DalmeLix.S002

Public Class S002Controller
    Inherits RenleTro.Threading.ThreadManager

    Private Const ThreadSleep As Integer = 250

    ''' <summary>
    ''' TagList carries the 64-bit tag IDs collected by one S002Comm.ISOInventory call, and it may
    ''' be empty.
    ''' </summary>
    Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As S002Controller, ByVal TagList As List(Of UInt64))
    Public Delegate Sub StatusChangeDelegate(ByVal sender As S002Controller, ByVal Status As ReaderTask)
    Public Delegate Sub InputLevelChangeDelegate(ByVal sender As S002Controller, ByVal InputLevel As Byte)
    Public Delegate Sub GetIOLevelDelegate(ByVal sender As S002Controller, ByVal IOStatus As S00xIO)
    Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As S002Controller, ByVal ReaderInfo As String)
    Public Delegate Sub ISOTagIdReadDelegate(ByVal ISOTagInfo As RenleTro.RFID.ISO15693.TagInfo)

    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event InputLevelChange As InputLevelChangeDelegate
    Public Event GetIOLevel As GetIOLevelDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate
    Public Event ISOTagIdRead As ISOTagIdReadDelegate

    Private Const CLASS_NAME As String = "S00x Control"

    Private Const MIN_WAKEUP_INTERVAL_MS As Integer = 10000
    Private Const MAX_WAKEUP_INTERVAL_MS As Integer = 60000
    Private Const DEFAULT_WAKEUP_INTERVAL_MS As Integer = 10000

    ''' <summary>
    ''' Used as the WaitAny timeout in ThreadMain. With the default, an idle connected reader is
    ''' re-queried about every 10.1 s: the 100 ms shutdown poll plus 10000 ms.
    ''' </summary>
    Private mWakeupInterval As Integer = DEFAULT_WAKEUP_INTERVAL_MS

    'Thread communication members
    Private mS002 As New S002Comm()
    Private mComPort As String = "COM1"      'You can assign a com port to the class, but it might always be COM1 so default to COM1, just in case.
    Private mUSBConn As RenleTro.FTDI.FTDIUSBConnection
    Private mErrorCode As Integer
    Private mErrorMessage As String
    ''' <summary>
    ''' Created with Task = Idle. CurrentTask reports its Task field.
    ''' </summary>
    Private mCurrentTask As New ThreadTask


    'Actual reader control thread
    Private mCommandQueue As RenleTro.Utility.BlockingQueue(Of ControlCommands)
    ''' <summary>
    ''' Set True only by S00xInitEntry after the full init succeeds. Any failed read or refresh
    ''' clears it, and the next loop pass then reconnects.
    ''' </summary>
    Private mIsConnected As Boolean = False
    ''' <summary>
    ''' Changed only on the control thread in ProcessCommandQueue, so it reflects commands already
    ''' processed, not ones still queued.
    ''' </summary>
    Private mAutoScanning As Boolean = False
    Private mS00xControlThread As System.Threading.Thread
    ''' <summary>
    ''' Manual-reset and kept signalled while scanning, so WaitAny returns at once and the loop
    ''' inventories every pass, paced only by the 100 ms shutdown wait.
    ''' </summary>
    Private mAutoScanEvent As New System.Threading.ManualResetEvent(False)

    Public Sub New()
        ' Every other constructor chains here, so the command queue always exists before the
        ' thread can read it.
        mCommandQueue = New RenleTro.Utility.BlockingQueue(Of S002Controller.ControlCommands)(5)
    End Sub

    Public Sub New(ByVal ComPort As String)
        Me.New()
        mComPort = ComPort
    End Sub

    ''' <summary>
    ''' When set, this connection takes precedence over mComPort in S00xInitEntry.
    ''' </summary>
    Public Sub New(ByVal USBConn As RenleTro.FTDI.FTDIUSBConnection)
        Me.New()
        mUSBConn = USBConn
    End Sub

    ''' <summary>
    ''' Runs only on the control thread. A repeated start or stop raises no second StatusChange
    ''' because of the flag checks.
    ''' </summary>
    Private Sub ProcessCommandQueue(ByVal CMD As ControlCommands)
        Select Case CMD
            Case ControlCommands.AutoScanStart
                If mAutoScanning = False Then
                    mAutoScanning = True
                    RaiseEvent StatusChange(Me, ReaderTask.AutoInventory)
                    ' Signalling after setting the flag makes the following WaitAny return
                    ' immediately, which keeps the scan loop running.
                    mAutoScanEvent.Set()
                End If

            Case ControlCommands.AutoScanStop
                ' Reset happens before the flag test, so the event ends unsignalled even if
                ' scanning was already off.
                mAutoScanEvent.Reset()
                If mAutoScanning = True Then
                    mAutoScanning = False
                    RaiseEvent StatusChange(Me, ReaderTask.Idle)
                End If

            Case ControlCommands.ReadTagData

            Case ControlCommands.WriteTagData

            Case ControlCommands.GetReaderStatus
                UpdateReaderInformationThreadEntry()
        End Select
    End Sub


    Protected Overrides Sub ThreadMain()
        Dim ManualState As Integer = 0
        Dim ShutDownRequested As Boolean
        Dim StopFlag As Boolean
        ' WaitAny reports the lowest signalled index, so shutdown outranks pending commands, and
        ' commands outrank scanning.
        Dim WaitHandles() As System.Threading.WaitHandle = New System.Threading.WaitHandle(2) {ShutdownEvent, mCommandQueue.WaitDequeue, mAutoScanEvent}
        Dim WaitResult As Integer

        ShutDownRequested = False

        Do
            Try
                ' If the link drops while the auto-scan event is still set, WaitAny returns at
                ' once. Reconnection is then retried about every 100 ms instead of every wakeup
                ' interval.
                If mIsConnected = False Then
                    S00xInitEntry()
                Else
                    'Process the queued commands
                    Do While mCommandQueue.IsEmpty = False
                        ' The whole queue is drained before scanning, so a Stop queued behind a
                        ' Start takes effect in the same pass and no inventory runs.
                        ProcessCommandQueue(mCommandQueue.Dequeue)
                    Loop

                    If mAutoScanning Then
                        ISOInventoryThreadEntry()
                    End If
                End If

                'Determine whether a shutdown is requested... if not, wait for a command, an auto scan or
                'a shutdown, or for the wakeup interval to elapse
                If ShutdownEvent.WaitOne(100, False) Then
                    'stop the scanner
                    If mAutoScanning Then mAutoScanEvent.Reset()
                    ' Setting ShutDownRequested ends the loop after this pass. The reader is
                    ' disconnected once, below.
                    ShutDownRequested = True
                Else
                    ' Any signalled handle just falls through to the next pass; its index is not
                    ' used otherwise.
                    WaitResult = System.Threading.WaitHandle.WaitAny(WaitHandles, mWakeupInterval, False)
                    ' Reader info is refreshed only when nothing was signalled for mWakeupInterval
                    ' ms, so an active scan or a steady flow of commands never triggers the refresh.
                    If WaitResult = System.Threading.WaitHandle.WaitTimeout Then
                        'refresh the reader information; the reader is marked as disconnected
                        'if the status retrieval was not successful.
                        If Not mS002.UpdateReaderInfo() Then
                            ' Status is saved before the reader is marked disconnected. The next
                            ' pass re-runs S00xInitEntry.
                            mErrorCode = mS002.LastStatusCode
                            mErrorMessage = mS002.LastStatusMessage
                            RaiseEvent StatusChange(Me, ReaderTask.Errored)
                            mIsConnected = False
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An exception is reported but neither clears mIsConnected nor ends the loop, so
                ' the next pass tries the same step again.
                RaiseEvent StatusChange(Me, ReaderTask.Errored)
            End Try
        Loop Until ShutDownRequested = True

        'Do Shutdown tasks
        mIsConnected = False
        StopFlag = False
        ' Runs once after the loop exits, and Stopped is the last status raised.
        mS002.Disconnect()
        RaiseEvent StatusChange(Me, ReaderTask.Stopped)
    End Sub


    Public Overrides ReadOnly Property Name() As String
        Get
            Name = CLASS_NAME
        End Get
    End Property


#Region "Public Properties"

    'Legacy support
    Property S002Comm() As S002Comm
        Get
            ' The control thread reads mS002 on every call, so a replacement takes effect from its
            ' next use.
            S002Comm = mS002
        End Get

        Set(ByVal mNewReader As S002Comm)
            mS002 = mNewReader
        End Set
    End Property


#End Region


#Region "Public Functions"


    Property ComPort() As String
        Get
            Return mComPort
        End Get

        Set(ByVal NewPort As String)
            mComPort = NewPort
        End Set
    End Property

    ''' <summary>
    ''' Reflects the last init or refresh result, not a live check of the link.
    ''' </summary>
    ReadOnly Property IsConnected() As Boolean
        Get
            Return mIsConnected
        End Get
    End Property

    ReadOnly Property CurrentTask() As ReaderTask
        Get
            Return mCurrentTask.Task
        End Get
    End Property

    ''' <summary>
    ''' The setter only enqueues a command. Reading this right after setting it can still return the
    ''' old value until the control thread processes the command.
    ''' </summary>
    Property AutoScanning() As Boolean
        Get
            Return mAutoScanning
        End Get
        Set(ByVal NewVal As Boolean)
            If NewVal = True Then
                mCommandQueue.Enqueue(ControlCommands.AutoScanStart)
            Else
                mCommandQueue.Enqueue(ControlCommands.AutoScanStop)
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each step runs only if the previous one succeeded. A reader that is not (or no longer)
    ''' connected is connected first, through the USB connection or else the COM port given.
    ''' mIsConnected becomes True only when reader info, RF and tag type all succeed.
    ''' </summary>
    Private Sub S00xInitEntry()
        Dim status As Boolean = False
        Dim diArray(7) As Boolean
        Dim doArray(7) As Boolean

        ' Disconnect runs first so Connect starts from a closed link.
        If Not mS002.IsConnected Then
            mS002.Disconnect()
            If mUSBConn IsNot Nothing Then mS002.Connect(mUSBConn) Else mS002.Connect(mComPort)
        End If
        ' Querying reader info is also the check that a reader actually answers on the link.
        status = mS002.UpdateReaderInfo

        If status Then
            'Update firmware information
            RaiseEvent ReaderInformationChange(Me, mS002.FirmwareVersion)
        End If

        If status Then status = mS002.TurnRFOn(False)
        If status Then status = mS002.SetTagType(TagType.NXP)

        If status = True Then
            mIsConnected = True
        Else
            If mS002.LastStatusCode < 0 Then
                'Try to detect the scanner on a different baud rate
            End If
        End If
    End Sub

    Private Sub C270InventoryThreadEntry()
        Dim TID As UInt64 = 0UL
        Dim TagList As New List(Of UInt64)(1)
        Try

        Catch ex As Exception
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End Try
        RaiseEvent RFIDTagsRead(Me, TagList)
    End Sub

    ''' <summary>
    ''' A False result with LastStatusCode 0 is treated as a normal pass, and only a non-zero code
    ''' drops the connection. RFIDTagsRead fires every pass, even with an empty list or after an
    ''' error.
    ''' </summary>
    Private Sub ISOInventoryThreadEntry()
        Dim TagList As New List(Of UInt64)

        Try
            If Not mS002.ISOInventory(TagList) Then
                If mS002.LastStatusCode <> 0 Then
                    RaiseEvent StatusChange(Me, ReaderTask.Errored)
                    mIsConnected = False
                End If
            End If
        Catch ex As Exception
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        End Try

        RaiseEvent RFIDTagsRead(Me, TagList)
    End Sub

    ''' <summary>
    ''' Handles the GetReaderStatus command. It reports ReaderIdentification, while init sends
    ''' FirmwareVersion through the same event.
    ''' </summary>
    Private Sub UpdateReaderInformationThreadEntry()
        If Not mS002.UpdateReaderInfo() Then
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
        Else
            RaiseEvent ReaderInformationChange(Me, mS002.ReaderIdentification)
        End If
    End Sub

    Public Enum ControlCommands
        AutoScanStart
        AutoScanStop
        ReadTagData
        WriteTagData
        GetReaderStatus
    End Enum

    ''' <summary>
    ''' Holds block read and write parameters, and only Task is read in this class.
    ''' </summary>
    Public Class ThreadTask
        Public StartBlock As Byte
        Public NumBlocks As Byte
        Public DataToWrite As Byte()
        Public WriteOptionFlag As Boolean
        Public BlockSize As Byte
        Public UID() As Byte = Nothing
        Public Task As ReaderTask
        Public Sub New()
            Me.Task = ReaderTask.Idle
        End Sub
        Public Sub New(ByVal Task As ReaderTask)
            Me.Task = Task
        End Sub
    End Class

    ''' <summary>
    ''' Stopped and Errored sit at the top of the Byte range, apart from the sequential values 0 to
    ''' 9.
    ''' </summary>
    Public Enum ReaderTask As Byte

        Idle
        Initializing
        C270Inventory
        ISOInventory
        C270AutoInventory
        AutoInventory
        SetOutput
        GetIO
        GetReaderStatus
        AutoScanning
        Stopped = 254
        Errored = 255

    End Enum

    ''' <summary>
    ''' Uses its own temporary S002Comm, separate from any controller. It returns True only if the
    ''' port connects and reader info is returned, and any exception yields False.
    ''' </summary>
    Public Shared Function DetectReader(ByVal ComPort As String, Optional ByVal BaudRate As Integer = RenleTro.RFID.DalmeLix.S002.S002Comm.DEFAULT_BAUD_RATE) As Boolean

        Dim detect As Boolean = False

        Dim mS002 As New S002Comm

        Try

            mS002.Connect(ComPort, BaudRate)
            If mS002.IsConnected Then
                If mS002.UpdateReaderInfo() Then
                    detect = True
                Else
                    'No valid reader information was returned
                    detect = False
                End If
            Else
                'Either invalid com port, or scanner is not on the com port
                detect = False
            End If

            mS002.Disconnect()
            mS002 = Nothing

        Catch ex As Exception
            detect = False
        End Try

        Return detect

    End Function

End Class
