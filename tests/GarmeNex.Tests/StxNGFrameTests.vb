Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RenleTro.Communications
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.RFID.DalmeLix.L400
Imports Xunit

''' <summary>
''' The StxNG frame as written at the top of StxNGFrame.vb, and L400Comm's commands and replies
''' going through it over a TCP link to a one-exchange reader on 127.0.0.1.
''' </summary>
Public Class StxNGFrameTests

    ''' <summary>
    ''' Written by the reader task from the parsed request payload; the tests read it only after
    ''' Exchange returns, and by then the Finally block has waited for that task.
    ''' </summary>
    Private Request As StxNGPayload

    ' Answers one request frame with Reply(request), written ChunkSize bytes at a time.
    Private Function Exchange(ByVal Job As Func(Of L400Comm, Boolean), ByVal Reply As Func(Of StxNGPayload, StxNGPayload), ByVal ChunkSize As Integer, ByVal Comm As L400Comm) As Boolean
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Reader As Task = Task.Run(
            Sub()
                Using Client As TcpClient = Listener.AcceptTcpClient(), Stream As NetworkStream = Client.GetStream()
                    Dim Held() As Byte = {}
                    Dim Chunk(255) As Byte
                    Dim Frame As StxNGFrame = Nothing
                    ' Reads pile up in Held until TryParse gives a whole frame. A closed link
                    ' (Read returns 0) ends the task without any reply, so Request stays unset.
                    Do While Frame Is Nothing
                        Dim Count As Integer = Stream.Read(Chunk, 0, Chunk.Length)
                        If Count = 0 Then Return
                        Held = Held.Concat(Chunk.Take(Count)).ToArray()
                        Frame = StxNGFrame.TryParse(Held)
                    Loop
                    Me.Request = Frame.GetPayload()
                    ' The reply is framed with address 0 and built from the request payload, so
                    ' its id can echo the request's id.
                    Dim Bytes() As Byte = New StxNGFrame(0, Reply(Me.Request)).GetFrameBytes()
                    ' Writing ChunkSize bytes per write, with a pause between writes, makes the
                    ' reply arrive over several reads, so L400Comm has to put it back together. A
                    ' 10-byte reply with ChunkSize 3 goes out in four writes, starting at offsets
                    ' 0, 3, 6 and 9.
                    For i As Integer = 0 To Bytes.Length - 1 Step ChunkSize
                        Stream.Write(Bytes, i, Math.Min(ChunkSize, Bytes.Length - i))
                        Thread.Sleep(20)
                    Next
                End Using
            End Sub)
        Comm.Connect(New EthernetConnection("127.0.0.1", CType(Listener.LocalEndpoint, IPEndPoint).Port))
        Try
            Return Job(Comm)
        Finally
            ' Disconnecting closes the link, so a reader still blocked in Read gets 0 and the task
            ' can end before the listener stops.
            Comm.Disconnect()
            Reader.Wait(5000)
            Listener.Stop()
        End Try
    End Function

    <Fact>
    Public Sub FrameLayoutCrcAndBufferRules()
        Dim Bytes() As Byte = New StxNGFrame(5, New StxNGPayload(&H1234US, New Byte() {&HAA, &HBB})).GetFrameBytes()
        ' Header 02h, address 5, length 04 00 little-endian (two id bytes plus two data bytes), id
        ' 1234h little-endian as 34 12, the data, then two CRC bytes.
        Assert.Equal(New Byte() {&H2, &H5, &H4, &H0, &H34, &H12, &HAA, &HBB, &HB7, &HEB}, Bytes)

        ' Too short: nothing taken. Complete: the frame leaves the buffer and the next byte stays.
        Dim Held() As Byte = Bytes.Take(9).ToArray()
        Assert.Null(StxNGFrame.TryParse(Held))
        Assert.Equal(9, Held.Length)
        Held = Bytes.Concat(New Byte() {&H2}).ToArray()
        Dim Payload As StxNGPayload = StxNGFrame.TryParse(Held).GetPayload()
        Assert.Equal(&H1234US, Payload.PayloadId)
        Assert.Equal(New Byte() {&HAA, &HBB}, Payload.Data)
        Assert.Equal(New Byte() {&H2}, Held)

        ' A CRC mismatch rejects the frame and drops the buffer.
        Bytes(9) = Bytes(9) Xor CByte(1)
        ' TryParse takes its argument by reference, which is why passing Bytes leaves that array
        ' empty here.
        Assert.Null(StxNGFrame.TryParse(Bytes))
        Assert.Empty(Bytes)
    End Sub

    <Fact>
    Public Sub CommandAndReplyThroughL400Comm_ReplySplitOverReads()
        Dim Value As UInt16
        Dim Comm As New L400Comm
        ' The reply echoes the request id with data 34 12, which Value reads little-endian as
        ' 1234h.
        Assert.True(Exchange(Function(c) c.TagGetParam(TagType.ISO15693, 8, Value),
                             Function(r) New StxNGPayload(r.PayloadId, New Byte() {&H34, &H12}), 3, Comm))
        Assert.Equal(CUShort(CommandId.TAG_GET_PARAM), Request.PayloadId)
        ' The request data is a leading 0, then the tag type, then the parameter number.
        Assert.Equal(New Byte() {0, CByte(TagType.ISO15693), 8}, Request.Data)
        Assert.Equal(&H1234US, Value)
        Assert.Equal(StatusCodes.OKAY, Comm.LastStatusCode)
    End Sub

    <Fact>
    Public Sub ErrorBitInReplyIdGivesTheReaderError()
        Dim Comm As New L400Comm
        ' This reply carries an error id in place of the request's id, so TagSetParam returns
        ' False.
        Assert.False(Exchange(Function(c) c.TagSetParam(TagType.C270, 5, 2),
                              Function(r) New StxNGPayload(CUShort(ErrorId.TagNotSupported), New Byte() {}), 64, Comm))
        Assert.Equal(CUShort(CommandId.TAG_SET_PARAM), Request.PayloadId)
        ' The value 2 goes out as two little-endian bytes, 2 and 0, after the parameter number 5.
        Assert.Equal(New Byte() {0, CByte(TagType.C270), 5, 2, 0}, Request.Data)
        Assert.Equal(CType(ErrorId.TagNotSupported, StatusCodes), Comm.LastStatusCode)
        Assert.Equal("Tag not supported.", Comm.LastStatusMessage)
    End Sub

End Class
