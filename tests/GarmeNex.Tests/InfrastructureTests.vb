Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RenleTro.Communications
Imports RenleTro.Logger
Imports RenleTro.Utility
Imports Xunit

''' <summary>
''' The maker's infrastructure under the reader links: TCP transport, byte order, the command
''' queue, the worker thread base and the file log.
''' </summary>
Public Class InfrastructureTests

    <Fact>
    Public Sub EthernetConnection_ExchangesBytesOverLoopback()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Try
            Dim Conn As New EthernetConnection("127.0.0.1", CType(Listener.LocalEndpoint, IPEndPoint).Port)
            Dim Received As New List(Of Byte)
            Dim Got3 As New ManualResetEvent(False)
            ' Bytes may arrive over several DataRx calls, so they are gathered under a lock, and
            ' the event is set once three have come. Only the first Count bytes of Data are valid.
            AddHandler Conn.DataRx, Sub(Sender As ByteStreamIO, Data() As Byte, Count As Integer)
                                        SyncLock Received
                                            Received.AddRange(Data.Take(Count))
                                            If Received.Count >= 3 Then Got3.Set()
                                        End SyncLock
                                    End Sub

            ' The listener queues the connection, so Connect can complete before AcceptTcpClient
            ' takes it.
            Assert.True(Conn.Connect())
            Using Server As TcpClient = Listener.AcceptTcpClient()
                Dim Stream As NetworkStream = Server.GetStream()
                Stream.Write(New Byte() {&H2, &H10, &H3}, 0, 3)
                Assert.True(Got3.WaitOne(5000))
                Assert.Equal(New Byte() {&H2, &H10, &H3}, Received.ToArray())

                ' Only Count bytes are sent.
                Assert.True(Conn.Send(New Byte() {&HAA, &HBB, &HCC}, 2))
                Dim Buffer(9) As Byte
                Stream.ReadTimeout = 5000
                Assert.Equal(2, Stream.Read(Buffer, 0, 10))
                Assert.Equal(&HBB, Buffer(1))
            End Using

            ' The reader closing its end disconnects the link.
            Dim Deadline As Date = Now.AddSeconds(5)
            ' Disposing the server socket closes its end. The link is expected to notice within
            ' five seconds, after which Send returns False instead of throwing.
            Do While Conn.IsConnected AndAlso Now < Deadline
                Thread.Sleep(20)
            Loop
            Assert.False(Conn.IsConnected)
            Assert.False(Conn.Send(New Byte() {1}, 1))
        Finally
            Listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub EthernetConnection_ConnectFailsWithoutException()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, IPEndPoint).Port
        ' Stopping the listener leaves nothing on the port, so the connection is refused, and
        ' Connect must return False rather than throw.
        Listener.Stop()

        Dim Conn As New EthernetConnection("127.0.0.1", Port)
        Assert.False(Conn.Connect())
        Assert.False(Conn.IsConnected)
    End Sub

    <Fact>
    Public Sub ByteWriterAndReader_UseFrameOrderByDefaultAndIsoOrderOnTrue()
        ' False selects frame order, high byte first: &H1234 gives 12 34, &HA1B2C3D4 gives A1 B2
        ' C3 D4, and True gives the single byte 1. The plain constructor behaves the same way.
        Dim Frame As New ByteWriter(False)
        Frame.Write(CByte(&H7))
        Frame.Write(CUShort(&H1234))
        Frame.Write(CUInt(&HA1B2C3D4UI))
        Frame.Write(True)
        Assert.Equal(New Byte() {&H7, &H12, &H34, &HA1, &HB2, &HC3, &HD4, &H1}, Frame.Data)
        Dim Plain As New ByteWriter()
        Plain.Write(CUShort(&H1234))
        Assert.Equal(New Byte() {&H12, &H34}, Plain.Data)

        ' True selects ISO order, low byte first, so &H0102030405060708 comes out as 8 down to 1.
        Dim Iso As New ByteWriter(True)
        Iso.Write(CULng(&H102030405060708UL))
        Assert.Equal(New Byte() {8, 7, 6, 5, 4, 3, 2, 1}, Iso.Data)

        Dim W As New ByteWriter
        W.Write(New UInteger() {&H11223344UI, &H55667788UI})
        W.Write(CULng(&HE0040100DEADBEEFUL))
        ' After two UInt32 values and one UInt64, all sixteen bytes are used, so another ReadByte
        ' throws.
        Dim R As New ByteReader(W.Data)
        Assert.Equal(New UInteger() {&H11223344UI, &H55667788UI}, R.ReadUInt32Array(2))
        Assert.Equal(&HE0040100DEADBEEFUL, R.ReadUInt64())
        Assert.Throws(Of IndexOutOfRangeException)(Sub() R.ReadByte())

        ' The StxE2 CRC goes high byte first, and GetInReverse undoes a reversal.
        Dim Buf(3) As Byte
        ' BitConverter gives EF BE on a little-endian machine, and PutInReverse writes them
        ' reversed from index 2, leaving BE EF at the end of Buf.
        ArrayEx.PutInReverse(BitConverter.GetBytes(CUShort(&HBEEF)), Buf, 2)
        Assert.Equal(New Byte() {0, 0, &HBE, &HEF}, Buf)
        Assert.Equal(&H102030405060708UL, BitConverter.ToUInt64(ArrayEx.GetInReverse(New Byte() {1, 2, 3, 4, 5, 6, 7, 8}), 0))

        ' Takes the first 2 bytes of the first array and the first byte of the second, giving 1 2
        ' 9.
        Assert.Equal(New Byte() {1, 2, 9}, ArrayEx.Concat(New Byte() {1, 2, 3}, 2, New Byte() {9, 8}, 1))
        Assert.Equal("0A FF", New Byte() {10, 255}.AsString("X2", " "))
        Assert.Equal("192.168.0.31", ArrayEx.AsString(New Byte() {192, 168, 0, 31}, "D", "."))
    End Sub

    <Fact>
    Public Sub BlockingQueue_DequeueWaitsForAnItem()
        Dim Q As New BlockingQueue(Of Integer)(5)
        Assert.True(Q.IsEmpty)
        Assert.False(Q.WaitDequeue.WaitOne(0))

        Dim Taken As Integer = -1
        Dim Taker As New Thread(Sub() Taken = Q.Dequeue())
        Taker.Start()
        ' Join timing out after 200 ms shows that Dequeue is still blocked on the empty queue.
        Assert.False(Taker.Join(200))

        Q.Enqueue(42)
        Assert.True(Taker.Join(5000))
        Assert.Equal(42, Taken)
        Assert.False(Q.WaitDequeue.WaitOne(0))
    End Sub

    <Fact>
    Public Sub BlockingQueue_FullQueueDropsOldestAndStaysSignalledUntilDrained()
        ' With capacity 2, the third Enqueue drops the oldest item, 1. The handle stays set until
        ' the last item is taken.
        Dim Q As New BlockingQueue(Of Integer)(2)
        Q.Enqueue(1)
        Q.Enqueue(2)
        Q.Enqueue(3)

        Assert.True(Q.WaitDequeue.WaitOne(0))
        Assert.Equal(2, Q.Dequeue())
        Assert.True(Q.WaitDequeue.WaitOne(0))
        Assert.Equal(3, Q.Dequeue())
        Assert.True(Q.IsEmpty)
        Assert.False(Q.WaitDequeue.WaitOne(0))
    End Sub

    Private Class Worker
        Inherits RenleTro.Threading.ThreadManager

        Public Passes As Integer
        Public Ended As New ManualResetEvent(False)

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Test worker"
            End Get
        End Property

        ''' <summary>
        ''' WaitOne(10, False) pauses 10 ms per pass and ends the loop once Shutdown sets the event,
        ''' so the self-shutdown on pass 3 leaves Passes at exactly 3.
        ''' </summary>
        Protected Overrides Sub ThreadMain()
            Do
                Passes += 1
                ' The worker can shut itself down, as L400Control does on a fatal connect error.
                If Passes = 3 Then Shutdown()
            Loop Until ShutdownEvent.WaitOne(10, False)
            Ended.Set()
        End Sub
    End Class

    <Fact>
    Public Sub ThreadManager_RunsThreadMainUntilShutdown()
        Dim W As New Worker()
        W.Start()
        Assert.True(W.Ended.WaitOne(5000))
        Assert.Equal(3, W.Passes)
        W.Shutdown()

        ' Start again after a shutdown; Shutdown from outside waits for the thread.
        W.Ended.Reset()
        ' Starting from 10, the count never hits 3, so only the outside Shutdown ends this run.
        ' Ended already being set at WaitOne(0) shows that Shutdown waited for the thread.
        W.Passes = 10
        W.Start()
        W.Shutdown()
        Assert.True(W.Ended.WaitOne(0))
    End Sub

    <Fact>
    Public Sub FileLogger_WritesMessagesItsLevelLetThrough()
        ' At LogError level, Info and Warning are expected to be dropped while Exc and Error are
        ' written. LogMsgUncond writes even at Info, with the detail after a space. Clearing first
        ' makes this the only logger.
        Dim Log As New FileLogger(LogLevel.LogError)
        Dim Mark As String = Guid.NewGuid().ToString("N")
        AppLogger.Clear()
        AppLogger.Add(Log)
        Try
            AppLogger.LogMsg(LogLevel.Info, "{0} hidden", Mark)
            AppLogger.LogMsg(LogLevel.Exc, "{0} failed: {1}", Mark, "disk")
            AppLogger.LogMsg(LogLevel.Warning, "{0} hidden", Mark)
            ' With no arguments, the message is written as given, so {raw} stays literal rather
            ' than being read as a placeholder.
            AppLogger.LogMsg(LogLevel.Error, Mark & " {raw}")
            AppLogger.LogMsgUncond(LogLevel.Info, Mark & " Error in Save().", "detail")
        Finally
            AppLogger.Clear()
        End Try

        ' Only lines containing this run's Mark count, because the file may hold earlier lines.
        Dim Lines = IO.File.ReadAllLines(Log.FileName).Where(Function(l) l.Contains(Mark)).ToArray()
        Assert.Equal(3, Lines.Length)
        Assert.Contains("ERROR", Lines(0))
        Assert.EndsWith(Mark & " failed: disk", Lines(0))
        Assert.EndsWith(Mark & " {raw}", Lines(1))
        Assert.EndsWith(Mark & " Error in Save(). detail", Lines(2))
    End Sub

    <Fact>
    Public Sub PortSorter_OrdersByTrailingNumber()
        ' Ports are sorted by the trailing number, not by text. A text sort would put COM10 before
        ' COM2.
        Dim Ports() As String = {"COM10", "/dev/ttyS1", "COM2", "com1"}
        Array.Sort(Ports, New PortSorter())
        Assert.Equal(New String() {"/dev/ttyS1", "com1", "COM2", "COM10"}, Ports)
    End Sub

End Class
