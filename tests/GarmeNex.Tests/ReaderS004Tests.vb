Imports RenleTro.Communications
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.RFID.DalmeLix.S004
Imports ISO = RenleTro.RFID.ISO15693
Imports Xunit

''' <summary>
''' The S004 jobs of the library (S004Comm) against ReaderSim playing an S004 reader.
''' </summary>
Public Class ReaderS004Tests

    ''' <summary>
    ''' The UIDs of the two tag lines in ReaderS002Tests.TAGS, in field order.
    ''' </summary>
    Private Const UID1 As ULong = &HE004010012345678UL
    Private Const UID2 As ULong = &HE0040100AABBCCDDUL

    ''' <summary>
    ''' Each test connects its own S004Comm over TCP to the simulator's port.
    ''' </summary>
    Private Shared Function Connect(ByVal Sim As ReaderSimProcess) As S004Comm
        Dim Reader As New S004Comm
        Reader.Connect(New EthernetConnection("127.0.0.1", Sim.Port))
        Return Reader
    End Function

    <Fact>
    Public Sub ConnectIdentifyResetRFAndDetectChip()
        Using Sim As New ReaderSimProcess("s004", ReaderS002Tests.TAGS)
            Dim Reader As S004Comm = Connect(Sim)
            Assert.True(Reader.IsConnected)
            Assert.Equal("S004SIM", Reader.ReaderIdentification)
            Assert.Equal("2.1", Reader.FirmwareVersion)

            Dim Type As TagType
            Assert.False(Reader.DetectChipType(DetectionMode.DoNotReadID, Type))
            ' S004 status codes are compared as bytes, unlike the Integer codes of the S002 and Px
            ' tests.
            Assert.Equal(CByte(ErrorId.RfNotOn), Reader.LastStatusCode)
            Assert.True(Reader.TurnRFOn())
            Assert.True(Reader.DetectChipType(DetectionMode.DoNotReadID, Type))
            Assert.Equal(TagType.ISO15693, Type)
            ' With ReadID mode, detection also gives ISO15693.
            Assert.True(Reader.DetectChipType(DetectionMode.ReadID, Type))
            Assert.Equal(TagType.ISO15693, Type)
            Assert.True(Reader.ResetReader())
            ' Detection fails after ResetReader, so the reset turned RF off.
            Assert.False(Reader.DetectChipType(DetectionMode.DoNotReadID, Type))
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub ISOInventoryTagMemoryAndAFI()
        Using Sim As New ReaderSimProcess("s004", ReaderS002Tests.TAGS)
            Dim Reader As S004Comm = Connect(Sim)
            Reader.TurnRFOn()
            Dim Tags As List(Of ULong) = Nothing
            Assert.True(Reader.ISOInventory(Tags))
            Assert.Equal(New ULong() {UID1, UID2}, Tags)

            ' Option-flag writes: the reader's answer starts with a success byte.
            Dim Written() As Byte = Enumerable.Range(1, 12).Select(Function(i) CByte(i)).ToArray()
            Dim Data() As Byte = Nothing
            ' 12 bytes with values 1 to 12 fill blocks 10 to 12 of UID2, with 4 bytes per block.
            Assert.True(Reader.ISOWriteTagBuffer(UID2, 10, 3, Written, 4, True))
            Assert.True(Reader.ISOReadTagBuffer(UID2, 10, 3, Data, 4))
            Assert.Equal(Written, Data)
            ' A single block, in the tag's memory order; unaddressed, the first tag answers.
            Assert.True(Reader.ISOReadSingleBlock(0, Data, 4))
            Assert.Equal(New Byte() {&H11, &H22, &H33, &H44}, Data)
            ' The unaddressed write to block 2 is checked with an addressed read of UID1, the tag
            ' that answers unaddressed commands.
            Assert.True(Reader.ISOWriteSingleBlock(2, New Byte() {9, 8, 7, 6}, 4, False))
            Assert.True(Reader.ISOReadTagBuffer(UID1, 2, 1, Data, 4))
            Assert.Equal(New Byte() {9, 8, 7, 6}, Data)
            ' Two tags answer an inventory: that is no single reply.
            Dim Response As ISO.ISO15693Response = Nothing
            Assert.False(Reader.ISOCmdExec(S004ISO15693CommandFlags.WaitReply, New ISO.ISO15693Command(ISO.RequestFlags.HighDataRate, ISO.CommandId.Inventory), Response))

            Assert.True(Reader.ISOWriteAFI(UID1, 7, False))
            Assert.True(Reader.ISOLockAFI(UID1, False))
            ' After AFI 7 is written and locked, writing AFI 8 fails with the ISO BlockLocked
            ' code.
            Assert.False(Reader.ISOWriteAFI(UID1, 8, False))
            Assert.Equal(CByte(ISO.ErrorId.BlockLocked), Reader.LastStatusCode)
            Dim Info As ISO.TagInfo = Nothing
            Assert.True(Reader.ISOGetSystemInfo(Info))
            Assert.Equal(UID1, Info.UID)

            Sim.Send("DEL E004010012345678")
            Sim.Send("DEL E0040100AABBCCDD")
            ' With the field empty, ISOInventory returns False and LastStatusCode is 0.
            Assert.False(Reader.ISOInventory(Tags))
            Assert.Equal(0, Reader.LastStatusCode)
            Reader.Disconnect()
        End Using
    End Sub

End Class
