Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RenleTro.Communications
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.RFID.DalmeLix.S002
Imports Xunit

''' <summary>
''' The StxE2 frame under every S002, S004 and Px exchange: fixed and variable layouts, the CRC,
''' and S002Comm talking through StxE2 to a scripted reader on 127.0.0.1.
''' </summary>
Public Class StxE2FrameTests

    Private Shared Function Frame(ByVal Header As Byte, ByVal Adrs As Byte, ByVal Id As Byte, ByVal Data() As Byte) As Byte()
        Dim F As New StxE2Frame(Header)
        F.Adrs = Adrs
        F.FrameId = Id
        F.SetData(Data)
        Return F.GetFrameBytes()
    End Function

    ' NOTADDRESSED variable-length reply: 0E id FF, each record as length + bytes, FF, CRC.
    Private Shared Function VariableReply(ByVal Id As Byte, ByVal ParamArray Records()() As Byte) As Byte()
        Dim Bytes As New List(Of Byte) From {&HE, Id, &HFF}
        For Each R As Byte() In Records
            Bytes.Add(CByte(R.Length))
            Bytes.AddRange(R)
        Next
        Bytes.Add(&HFF)
        Dim Crc As UShort = StxE2Frame.CalcCRC(Bytes.ToArray(), 1, Bytes.Count - 1)
        Bytes.Add(CByte(Crc >> 8))
        Bytes.Add(CByte(Crc And &HFF))
        Return Bytes.ToArray()
    End Function

    ' Answers each command frame with the next reply, written 3 bytes at a time so that every
    ' reply reaches StxE2 over several reads. Returns the command frames received.
    Private Shared Function Converse(ByVal Job As Action(Of S002Comm), ByVal ParamArray Replies()() As Byte) As List(Of StxE2Frame)
        Dim Commands As New List(Of StxE2Frame)
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Reader As Task = Task.Run(
            Sub()
                Using Client As TcpClient = Listener.AcceptTcpClient(), Stream As NetworkStream = Client.GetStream()
                    Dim Held() As Byte = {}
                    Dim Chunk(255) As Byte
                    For Each Reply As Byte() In Replies
                        Dim Cmd As StxE2Frame = StxE2Frame.TryParse(Held)
                        Do While Cmd Is Nothing
                            Dim Count As Integer = Stream.Read(Chunk, 0, Chunk.Length)
                            If Count = 0 Then Return
                            Held = Held.Concat(Chunk.Take(Count)).ToArray()
                            Cmd = StxE2Frame.TryParse(Held)
                        Loop
                        Commands.Add(Cmd)
                        For i As Integer = 0 To Reply.Length - 1 Step 3
                            Stream.Write(Reply, i, Math.Min(3, Reply.Length - i))
                            Thread.Sleep(15)
                        Next
                    Next
                End Using
            End Sub)
        Dim Comm As New S002Comm
        Try
            Comm.Connect(New EthernetConnection("127.0.0.1", CType(Listener.LocalEndpoint, IPEndPoint).Port))
            Job(Comm)
        Finally
            Comm.Disconnect()
            Reader.Wait(5000)
            Listener.Stop()
        End Try
        Return Commands
    End Function

    ' GetReaderType (family byte 2) and S00xGetVersion (1.2, "LF10149"), which Connect sends.
    Private Shared ReadOnly Identify()() As Byte = {
        Frame(&HE, 0, CommandId.GetReaderType, {0, 0, 0, 2}),
        Frame(&HE, 0, CommandId.S00xGetVersion, New Byte() {1, 2}.Concat(Text.Encoding.ASCII.GetBytes("LF10149")).ToArray())}

    <Fact>
    Public Sub FixedLayouts_HeaderAddressLengthAndCrc()
        ' CRC-16 reflected 1021h, initial 0: the standard check value of "123456789".
        Assert.Equal(&H2189US, StxE2Frame.CalcCRC(Text.Encoding.ASCII.GetBytes("123456789")))

        ' STANDARD and NOTADDRESSED end with the CRC of every byte after the header, high byte
        ' first. NOTSECURED and FASTMODE have none; only STANDARD and NOTSECURED carry an address.
        Dim Crc As UShort = StxE2Frame.CalcCRC({&H5, &H31, &H2, &HAA, &HBB})
        Assert.Equal(New Byte() {&H2, &H5, &H31, &H2, &HAA, &HBB, CByte(Crc >> 8), CByte(Crc And &HFF)}, Frame(&H2, 5, &H31, {&HAA, &HBB}))
        Crc = StxE2Frame.CalcCRC({&H31, &H2, &HAA, &HBB})
        Assert.Equal(New Byte() {&HE, &H31, &H2, &HAA, &HBB, CByte(Crc >> 8), CByte(Crc And &HFF)}, Frame(&HE, 5, &H31, {&HAA, &HBB}))
        Assert.Equal(New Byte() {&H6, &H5, &H31, &H2, &HAA, &HBB}, Frame(&H6, 5, &H31, {&HAA, &HBB}))
        Assert.Equal(New Byte() {&H1E, &H31, &H2, &HAA, &HBB}, Frame(&H1E, 5, &H31, {&HAA, &HBB}))

        ' A parsed frame leaves the buffer and what follows it stays; the CRC is not kept as data.
        Dim Held() As Byte = Frame(&H2, 5, &H31, {&HAA, &HBB}).Concat(New Byte() {&HE}).ToArray()
        Dim F As StxE2Frame = StxE2Frame.TryParse(Held)
        Assert.Equal(5, F.Adrs)
        Assert.Equal(&H31, F.FrameId)
        Assert.Equal(New Byte() {&HAA, &HBB}, F.Data.Single())
        Assert.Equal(New Byte() {&HE}, Held)

        ' Too short for its length byte: nothing taken. An unknown header drops the buffer.
        Held = {&H1E, &H31, &H2, &HAA}
        Assert.Null(StxE2Frame.TryParse(Held))
        Assert.Equal(4, Held.Length)
        Held = {&H7, &H1E, &H31, &H0}
        Assert.Null(StxE2Frame.TryParse(Held))
        Assert.Empty(Held)
    End Sub

    <Fact>
    Public Sub VariableLayout_RecordsUntilFFh()
        Dim Held() As Byte = {&H1E, &H31, &HFF, &H2, &HAA, &HBB, &H0, &H1, &HCC, &HFF, &H1E}
        Dim F As StxE2Frame = StxE2Frame.TryParse(Held)
        Assert.True(F.IsVariableLength)
        Assert.Equal(New Byte()() {New Byte() {&HAA, &HBB}, New Byte() {}, New Byte() {&HCC}}, F.Data.ToArray())
        Assert.Equal(New Byte() {&H1E}, Held)
        ' Written again, a parsed frame gives its own bytes.
        Assert.Equal(New Byte() {&H1E, &H31, &HFF, &H2, &HAA, &HBB, &H0, &H1, &HCC, &HFF}, F.GetFrameBytes())

        ' The CRC of a NOTADDRESSED frame follows the closing FFh: without it the frame is not
        ' complete yet.
        Dim Reply() As Byte = VariableReply(&H31, {&HAA})
        Held = Reply.Take(Reply.Length - 2).ToArray()
        Assert.Null(StxE2Frame.TryParse(Held))
        Assert.Equal(Reply.Length - 2, Held.Length)
        Held = Reply.Concat(New Byte() {&HE}).ToArray()
        F = StxE2Frame.TryParse(Held)
        Assert.Equal(New Byte() {&HAA}, F.Data.Single())
        Assert.Equal(New Byte() {&HE}, Held)
        Assert.Equal(Reply, F.GetFrameBytes())

        ' The records may add up to more than a length byte holds.
        Held = VariableReply(&H31, Enumerable.Repeat(New Byte(11) {}, 25).ToArray())
        Assert.Equal(25, StxE2Frame.TryParse(Held).Data.Count)

        ' No closing FFh yet: the frame is incomplete and stays in the buffer.
        Held = {&HE, &H31, &HFF, &H2, &HAA, &HBB}
        Assert.Null(StxE2Frame.TryParse(Held))
        Assert.Equal(6, Held.Length)
    End Sub

    <Fact>
    Public Sub ReplySplitOverReads_S002Inventory()
        Dim Tags As New List(Of ULong)
        Dim Commands As List(Of StxE2Frame) = Converse(
            Sub(c)
                Assert.True(c.IsConnected)
                Assert.True(c.ISOInventory(Tags))
            End Sub,
            Identify(0), Identify(1),
            VariableReply(CommandId.ISOCmdExec, {0, 0, 0, 1, 2, 3, 4, 5, 6, 7, &HE0}, {1, 0, 0, 9, 9, 9, 9, 9, 9, 9, 9}, {0, 0, 0, 8, 7, 6, 5, 4, 3, 2, &HE0}),
            Frame(&HE, 0, CommandId.TurnRFOff, {}))

        ' The record with a nonzero status is skipped.
        Assert.Equal(New ULong() {&HE007060504030201UL, &HE002030405060708UL}, Tags)
        ' [request type][ISO flags: high data rate, inventory][Inventory][AFI 0]
        Assert.Equal(CByte(CommandId.ISOCmdExec), Commands(2).FrameId)
        Assert.Equal(New Byte() {CByte(S002ISO15693RequestType.UseSavedAirProtocol), &H6, &H1, &H0}, Commands(2).Data.Single())
        Assert.Equal(CByte(CommandId.TurnRFOff), Commands(3).FrameId)
    End Sub

    <Fact>
    Public Sub ErrorFrame_GivesTheReaderError()
        Dim Commands As List(Of StxE2Frame) = Converse(
            Sub(c)
                Assert.False(c.TurnRFOn(True))
                Assert.Equal(&H88, c.LastStatusCode)
                Assert.Equal("RF is NOT On", c.LastStatusMessage)
            End Sub,
            Identify(0), Identify(1), Frame(&HE, 0, ErrorId.RF_IS_NOT_ON, {}), Frame(&HE, 0, CommandId.TurnRFOff, {}))

        Assert.Equal(New Byte() {&H13}, Commands(2).Data.Single())
    End Sub

End Class
