Imports RenleTro.Utility
Imports RenleTro.Logger
Imports RenleTro.Logger.AppLogger
Imports System.Threading
Imports RenleTro.RFID.ISO15693
Imports RenleTro.Communications
Imports System.IO.Ports

Namespace S002


  ''' <summary>
  ''' Owns a single S002Comm used only from the control thread. It connects on the first loop pass
  ''' and reconnects whenever mIsConnected is cleared. Requests from other threads arrive only
  ''' through mCommandQueue.
  ''' </summary>
  Public Class S002Control
    Inherits RenleTro.Threading.ThreadManager

    Private Const ThreadSleep As Integer = 250

    Public Class ThreadTask
      Public StartBlock As Byte
      Public NumBlocks As Byte
      Public DataToWrite() As Byte
      Public WriteOptionFlag As Boolean
      Public BlockSize As Byte
      Public UID() As Byte = Nothing
      Public Task As ReaderTask = ReaderTask.Idle

      Public Sub New()
      End Sub

      Public Sub New(ByVal Task As ReaderTask)
        Me.Task = Task
      End Sub

    End Class

    Public Enum ReaderTask As Byte
      Idle = 0
      Initializing = 1
      C270Inventory = 2
      ISOInventory = 3
      C270AutoInventory = 4
      AutoInventory = 5
      SetOutput = 6
      GetIO = 7
      GetReaderStatus = 8
      AutoScanning = 9
      Stopped = 254
      Errored = 255
    End Enum

    Public Enum ControlCommands
      AutoScanStart = 0
      AutoScanStop = 1
      ReadTagData = 2
      WriteTagData = 3
      GetReaderStatus = 4
    End Enum

    Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As S002Control, ByVal TagList As List(Of ULong))
    Public Delegate Sub StatusChangeDelegate(ByVal sender As S002Control, ByVal Status As ReaderTask)
    Public Delegate Sub InputLevelChangeDelegate(ByVal sender As S002Control, ByVal InputLevel As Byte)
    Public Delegate Sub GetIOLevelDelegate(ByVal sender As S002Control, ByVal IOStatus As S00xIO)
    Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As S002Control, ByVal ReaderInfo As String)
    Public Delegate Sub ISOTagIdReadDelegate(ByVal ISOTagInfo As TagInfo)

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

    Private mWakeupInterval As Integer = DEFAULT_WAKEUP_INTERVAL_MS

    Private mS002 As New S002Comm
    Private mComPort As String = "COM1"
    Private mErrorCode As Integer
    Private mErrorMessage As String
    Private mCurrentTask As New ThreadTask
    Private mCommandQueue As BlockingQueue(Of ControlCommands)
    Private mIsConnected As Boolean = False
    Private mAutoScanning As Boolean = False

    Private mS00xControlThread As Thread
    Private mAutoScanEvent As ManualResetEvent

    Public Sub New()
      ' Initialize unsafe objects
      mCommandQueue = New BlockingQueue(Of ControlCommands)(5)
      ' Created before the thread starts, because ThreadMain takes its wait handles once, at
      ' entry.
      mAutoScanEvent = New ManualResetEvent(False)
    End Sub

    Public Sub New(ByVal ComPort As String)
      Me.New()
      mComPort = ComPort
    End Sub

    ''' <summary>
    ''' Runs on the control thread, so StatusChange and ReaderInformationChange handlers are
    ''' called on that thread, not the caller's. A repeated AutoScanStart is ignored.
    ''' </summary>
    Private Sub ProcessCommandQueue(ByVal CMD As ControlCommands)

      Select Case CMD

        Case ControlCommands.AutoScanStart
          If Not mAutoScanning Then
            mAutoScanning = True

            RaiseEvent StatusChange(Me, ReaderTask.AutoInventory)

            ' Set trigger for main thread
            mAutoScanEvent.Set()
          End If

        Case ControlCommands.AutoScanStop
          ' Reset even when not scanning. A signalled manual-reset event would make every
          ' WaitAny return at once.
          mAutoScanEvent.Reset()

          If mAutoScanning Then
            mAutoScanning = False

            RaiseEvent StatusChange(Me, ReaderTask.Idle)
          End If

        Case ControlCommands.ReadTagData

        Case ControlCommands.WriteTagData

        Case ControlCommands.GetReaderStatus
          Me.UpdateReaderInformationThreadEntry()

      End Select


    End Sub

    Protected Overrides Sub ThreadMain()
      Dim cnt As Integer = 0
      Dim IsShutdown As Boolean = False
      Dim IsWaiting As Boolean
      ' Bounds are 0 to 2, so the array holds three handles.
      Dim WaitHandles(2) As WaitHandle

      WaitHandles(0) = ShutdownEvent
      WaitHandles(1) = mCommandQueue.WaitDequeue
      ' While auto-scanning this event stays set, so WaitAny returns immediately. Scans then
      ' repeat roughly every 100 ms, paced by the shutdown check, instead of every
      ' mWakeupInterval.
      WaitHandles(2) = mAutoScanEvent

      Do
        Try
          ' Initialization is retried on every pass until it succeeds. Queued commands and
          ' scanning wait until then.
          If Not mIsConnected Then
            ' Initialize the control for tag reads
            S00xInitEntry()
          Else

            ' If we have commands to process, pop them off of the queue first
            While Not mCommandQueue.IsEmpty
              ' The queue is drained before scanning, so an AutoScanStop queued during a scan
              ' stops the next inventory.
              ProcessCommandQueue(mCommandQueue.Dequeue)
            End While

            If mAutoScanning Then
              ISOInventoryThreadEntry()
            End If
          End If

          ' Check for exit
          If ShutdownEvent.WaitOne(100, False) Then
            If mAutoScanning Then
              mAutoScanEvent.Reset()
            End If
            ' Alert main thread to exit or restart
            IsShutdown = True
          Else
            ' Not exiting, so to to periodically wake up to check reader status
            If WaitHandle.WaitAny(WaitHandles, mWakeupInterval, False) = WaitHandle.WaitTimeout Then
              ' We've timed out - so check the reader information
              If Not mS002.UpdateReaderInfo() Then

                ' Reader update failed. Either comms with the reader has been lost, or the reader
                ' is reporting an error, so record the error code and reset the control
                mErrorCode = mS002.LastStatusCode
                mErrorMessage = mS002.LastStatusMessage

                RaiseEvent StatusChange(Me, ReaderTask.Errored)

                ' Force the control to reset
                mIsConnected = False
              End If
            End If
          End If

        Catch ex As Exception

          ' An exception does not clear mIsConnected. The loop continues with the same
          ' connection state.
          RaiseEvent StatusChange(Me, ReaderTask.Errored)
          LogMsg(LogLevel.Error, "S00xControl: Exception in ThreadMain: {0}", ex.Message)
        End Try

      Loop Until IsShutdown

      ' Reached only after shutdown. The port is released before Stopped is raised, so Stopped
      ' is the last event.
      mIsConnected = False
      IsWaiting = False
      mS002.Disconnect()
      RaiseEvent StatusChange(Me, ReaderTask.Stopped)

    End Sub

    Public Overrides ReadOnly Property Name() As String
      Get
        Return CLASS_NAME
      End Get
    End Property

    Public Property ComPort() As String
      Get
        Return mComPort
      End Get
      Set(ByVal Value As String)
        mComPort = Value
      End Set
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
    ''' The setter only queues a command. The getter changes once the control thread has processed
    ''' it, and only while connected.
    ''' </summary>
    Public Property AutoScanning() As Boolean
      Get
        Return mAutoScanning
      End Get
      Set(ByVal Value As Boolean)
        If Value Then
          mCommandQueue.Enqueue(ControlCommands.AutoScanStart)
        Else
          mCommandQueue.Enqueue(ControlCommands.AutoScanStop)
        End If
      End Set
    End Property

#Region "Thread Entry Points"

    ''' <summary>
    ''' Each step runs only if the previous one succeeded: connect at 38400, read reader info,
    ''' publish the firmware version, turn RF on, select all tag types. mIsConnected is set only
    ''' when every step succeeds. A failed Connect shows up here as UpdateReaderInfo returning
    ''' False.
    ''' </summary>
    Private Sub S00xInitEntry()
      Dim Ok As Boolean = False
      Dim Controls(7) As Boolean
      Dim Status(7) As Boolean

      ' Initialize
      mS002.Connect(mComPort, S002Comm.DEFAULT_BAUD_RATE)
      Ok = mS002.UpdateReaderInfo()
      If Ok Then
        RaiseEvent ReaderInformationChange(Me, mS002.FirmwareVersion)
        Ok = mS002.TurnRFOn(False)
      End If

      If Ok Then Ok = mS002.SetTagType(TagType.ALLTags)

      If Ok Then
        mIsConnected = True
      Else
        If mS002.LastStatusCode < 0 Then

          ' Low-Level Communication Failure - May need to check baudrate here...


        End If
      End If

    End Sub

    Private Sub C270InventoryThreadEntry()
      Dim UID As ULong = 0
      Dim TagList As New List(Of ULong)(1)

      Try

      Catch ex As Exception
        LogMsg(LogLevel.Debug, ex.ToString)

        RaiseEvent StatusChange(Me, ReaderTask.Errored)
        mIsConnected = False
      End Try

      ' Return the list of tags
      RaiseEvent RFIDTagsRead(Me, TagList)

    End Sub

    ''' <summary>
    ''' RFIDTagsRead is raised on every call, even after an error, possibly with an empty list. A
    ''' False result with LastStatusCode 0 counts as no tags, not a fault.
    ''' </summary>
    Private Sub ISOInventoryThreadEntry()
      Dim TagList As New List(Of ULong)

      Try

        If Not mS002.ISOInventory(TagList) Then

          ' Do we have an error with the reader?
          If mS002.LastStatusCode <> 0 Then
            RaiseEvent StatusChange(Me, ReaderTask.Errored)
            mIsConnected = False
          End If

        End If

      Catch ex As Exception
        LogMsg(LogLevel.Debug, ex.Message)
        RaiseEvent StatusChange(Me, ReaderTask.Errored)
        mIsConnected = False
      End Try

      ' Return the list of tags
      RaiseEvent RFIDTagsRead(Me, TagList)

    End Sub

    ''' <summary>
    ''' Publishes ReaderIdentification through the same event that initialization uses for
    ''' FirmwareVersion.
    ''' </summary>
    Private Sub UpdateReaderInformationThreadEntry()
      If Not (mS002.UpdateReaderInfo()) Then
        RaiseEvent StatusChange(Me, ReaderTask.Errored)
        mIsConnected = False
      Else
        RaiseEvent ReaderInformationChange(Me, mS002.ReaderIdentification)
      End If
    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Uses its own S002Comm on the given port, separate from any running control. Exceptions are
    ''' swallowed and reported as False.
    ''' </summary>
    Public Shared Function DetectReader(ByVal ComPort As String, Optional ByVal BaudRate As Integer = S002Comm.DEFAULT_BAUD_RATE) As Boolean
      Dim Result As Boolean = False
      Dim Probe As New S002Comm

      Try
        Probe.Connect(ComPort, BaudRate)
        If Probe.IsConnected Then
          If Probe.UpdateReaderInfo Then
            ' Get the Reader Info
            Result = True
          Else
            ' Wrong baudrate?
            Result = False
          End If
        Else
          ' Something wrong - could be no reader on other end
          Result = False
        End If

        ' Clean up
        Probe.Disconnect()
        Probe = Nothing

      Catch ex As Exception
        Result = False
        Probe.Disconnect()
      End Try

      Return Result
    End Function

    ''' <summary>
    ''' Attempt to take a Series D2 reader out of stand-alone mode
    ''' </summary>
    Public Shared Function TakeOutOfStandaloneMode(ByVal ComPort As String, Optional ByVal BaudRate As Integer = S002Comm.DEFAULT_BAUD_RATE) As Boolean
      Dim Result As Boolean = False
      Dim Probe As S002Comm
      Dim SerCon As SerialConnection
      Dim TmpBaud As Integer
      ' The reader's current baud rate is unknown, so "S" is sent once at each rate in this
      ' order.
      Dim BaudRates() As Integer = New Integer() { _
        9600, _
        19200, _
        38400, _
        4800}


      ' Force reader to look at all baudrates
      Try
        SerCon = New SerialConnection
        For Each TmpBaud In BaudRates
          If SerCon.Connect(ComPort, TmpBaud, Parity.None, 8, StopBits.One) Then
            SerCon.Send("S")
            SerCon.Disconnect()
          End If
        Next
        ' True even if no rate could connect. The detection below decides the final result.
        Result = True

      Catch ex As Exception
        Result = False
        If SerCon IsNot Nothing Then SerCon.Disconnect()
      End Try

      If Result Then

        ' Now, just go thorugh the normal logic to detect the reader
        Try
          Probe = New S002Comm

          Probe.Connect(ComPort, BaudRate)
          If Probe.IsConnected Then
            If Probe.UpdateReaderInfo Then
              ' Get the Reader Info
              Result = True
            Else
              ' Wrong baudrate?
              Result = False
            End If
          Else
            ' Something wrong - could be no reader on other end
            Result = False
          End If

          ' Clean up
          Probe.Disconnect()
          Probe = Nothing

        Catch ex As Exception
          Result = False
          Probe.Disconnect()
        End Try

      End If

      Return Result
    End Function

#End Region

  End Class

  ''' <summary>
  ''' Class to represent
  ''' </summary>
  Public Class S00xIO

    Public SignalDetectionPin As Boolean


    Public VIO1 As Boolean
    Public VIO2 As Boolean
    Public VIO3 As Boolean
    Public VIO4 As Boolean
    Public DIO1 As Boolean
    Public DIO2 As Boolean
    Public DIO3 As Boolean
    Public DIO4 As Boolean
    Public SIO1 As Boolean
    Public SIO2 As Boolean
    Public SIO3 As Boolean
    Public SIO4 As Boolean
    Public SVIO1 As Boolean
    Public SVIO2 As Boolean
    Public SVIO3 As Boolean
    Public SVIO4 As Boolean
    Public SDIO1 As Boolean
    Public SDIO2 As Boolean
    Public SDIO3 As Boolean
    Public SDIO4 As Boolean

    Public Shared Function TryParse(ByVal Data() As Byte) As S00xIO
      Dim IO As New S00xIO()

      ' Exactly four bytes are required; any other length returns Nothing.
      If Data.Length <> 4 Then Return Nothing

      Try
        ' Possible IO Settings
        '  V_IO1     OUT  (C210)
        '  V_IO1     IN
        '  V_IO2     OUT  (C210)
        '  V_IO2     IN
        '  V_IO3     OUT  (Alternate C210)
        '  V_IO3     IN
        '  V_IO4     OUT  (Alternate C210)
        '  V_IO4     IN
        '  D_IO1     OUT  (C220)
        '  D_IO1     IN   (Alternate C210, C270)
        '  D_IO2     OUT  (C220)
        '  D_IO2     IN   (C270)
        '  D_IO3     OUT  (C220)
        '  D_IO3     IN   (C270)
        '  D_IO4     OUT  (C220)
        '  D_IO4     IN   (C270)
        '  E_IO1            (TN200C01 only!)
        '  E_IO2            (TN200C01 only)
        '  S_IO1     OUT  (TN200/C270)
        '  S_IO1     IN   (TN200/C270)
        '  S_IO2     OUT  (TN200/C270)
        '  S_IO2     IN   (TN200/C270)
        '  S_IO3     OUT  (TN200/C270)
        '  S_IO3     IN   (TN200/C270)
        '  S_IO4     OUT  (TN200/C270)
        '  S_IO4     IN   (TN200/C270)
        '  SPECIAL_IO       (TN200C01 only!)
        '  S-V_IO1          (TN200C01 only!)
        '  S-V_IO2          (TN200C01 only)
        '  S-V_IO3          (TN200C01 only)
        '  S-V_IO4          (TN200C01 only)
        '  S-D_IO1          (TN200C01 only!)
        '  S-D_IO2          (TN200C01 only)
        '  S-D_IO3          (TN200C01 only)
        '  S-D_IO4          (TN200C01 only)

        ' Byte1
        IO.SignalDetectionPin = CBool(Data(0) And &H80)
        ' Special_IO -- (&H40) is ignored in this release

        ' Low Byte
        IO.VIO1 = CBool(Data(0) And &H1)
        IO.VIO2 = CBool(Data(0) And &H2)
        IO.VIO3 = CBool(Data(0) And &H4)
        IO.VIO4 = CBool(Data(0) And &H8)

        ' Mid Low Byte
        IO.DIO1 = CBool(Data(1) And &H1)
        IO.DIO2 = CBool(Data(1) And &H2)
        IO.DIO3 = CBool(Data(1) And &H4)
        IO.DIO4 = CBool(Data(1) And &H8)

        ' High Byte
        IO.SIO1 = CBool(Data(2) And &H1)
        IO.SIO2 = CBool(Data(2) And &H2)
        IO.SIO3 = CBool(Data(2) And &H4)
        IO.SIO4 = CBool(Data(2) And &H8)

        ' Mid High Byte
        IO.SVIO1 = CBool(Data(3) And &H1)
        IO.SVIO2 = CBool(Data(3) And &H2)
        IO.SVIO3 = CBool(Data(3) And &H4)
        IO.SVIO4 = CBool(Data(3) And &H8)
        ' Data(3) uses all eight bits: S-V_IO in the low nibble and S-D_IO in the high nibble.
        IO.SDIO1 = CBool(Data(3) And &H10)
        IO.SDIO2 = CBool(Data(3) And &H20)
        IO.SDIO3 = CBool(Data(3) And &H40)
        IO.SDIO4 = CBool(Data(3) And &H80)

      Catch ex As Exception
        IO = Nothing
      End Try

      Return IO
    End Function

  End Class

End Namespace
