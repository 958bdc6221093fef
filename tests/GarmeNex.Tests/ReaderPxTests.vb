Imports System.Collections.Concurrent
Imports RenleTro.Communications
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.RFID.DalmeLix.Px
Imports ISO = RenleTro.RFID.ISO15693
Imports Xunit

''' <summary>
''' The Px jobs of the library (PxComm, PxControl) against ReaderSim playing a Px reader.
''' </summary>
Public Class ReaderPxTests

    ''' <summary>
    ''' UID1 and UID2 are the UIDs of the first and second tag lines of ReaderS002Tests.TAGS, so
    ''' every inventory here expects UID1 before UID2.
    ''' </summary>
    Private Const UID1 As ULong = &HE004010012345678UL
    Private Const UID2 As ULong = &HE0040100AABBCCDDUL

    ''' <summary>
    ''' Each test connects its own PxComm to the simulator's TCP port. The test disconnects it, and
    ''' the Using block around the simulator kills the process even when an assertion fails first.
    ''' </summary>
    Private Shared Function Connect(ByVal Sim As ReaderSimProcess) As PxComm
        Dim Reader As New PxComm
        Reader.Connect(New EthernetConnection("127.0.0.1", Sim.Port))
        Return Reader
    End Function

    <Fact>
    Public Sub ConnectIdentifyRFPowerIOAndSettings()
        ' The Px simulator loads the same tag text as the S002 tests, so the UIDs and block
        ' contents asserted below come from ReaderS002Tests.TAGS.
        Using Sim As New ReaderSimProcess("px", ReaderS002Tests.TAGS)
            Dim Reader As PxComm = Connect(Sim)
            Assert.True(Reader.IsConnected)
            ' These identification and firmware strings are the Px simulator's; the S002 and S004
            ' tests expect different ones.
            Assert.Equal("LF12041", Reader.ReaderIdentification)
            Assert.Equal("2.1", Reader.FirmwareVersion)

            Dim Level, State As Byte
            Dim Text As String = Nothing
            ' Only success is asserted here, not the level's value.
            Assert.True(Reader.PowerSupplyLevel(Level))
            Assert.True(Reader.GetStandAloneSettings(1, Text))
            Assert.Equal("0", Text)
            ' The output set to True must read back as state 1.
            Assert.True(Reader.SetIO(True))
            Assert.True(Reader.GetIO(State))
            Assert.Equal(1, State)

            Dim Type As TagType
            ' RF starts off, so chip detection fails with the Px RFIsNotOn code. It succeeds only
            ' after TurnRFOn, which is why the failing call must come first.
            Assert.False(Reader.DetectChipType(False, Type))
            Assert.Equal(CInt(ErrorId.RFIsNotOn), Reader.LastStatusCode)
            Assert.True(Reader.TurnRFOn())
            Assert.True(Reader.DetectChipType(False, Type))
            Assert.Equal(TagType.ISO15693, Type)
            Assert.True(Reader.ResetReader())
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub C240AndC270TagCommands()
        Using Sim As New ReaderSimProcess("px", ReaderS002Tests.TAGS)
            Dim Reader As PxComm = Connect(Sim)
            ' TurnRFOn's result is not asserted, but every tag command below needs RF on.
            Reader.TurnRFOn()
            Dim Id, Protection As ULong
            Dim Pages() As ULong = Nothing
            ' The C240 id read returns UID1, the first tag of the field.
            Assert.True(Reader.C240ReadTagId(Id))
            Assert.Equal(UID1, Id)
            ' Block 7 page 3 is written, then the whole block is read. Pages is indexed by page,
            ' so the value must sit at index 3.
            Assert.True(Reader.C240WriteBlockPage(7, 3, &HA1B2C3D4E5F60718UL))
            Assert.True(Reader.C240ReadBlock(7, Pages))
            Assert.Equal(&HA1B2C3D4E5F60718UL, Pages(3))
            ' Protection 5 is written and then cleared, so the protection read afterwards must be
            ' 0.
            Assert.True(Reader.C240WriteProtection(&H5UL))
            Assert.True(Reader.C240ClearAccessRights())
            Assert.True(Reader.C240ReadProtection(Protection))
            Assert.Equal(0UL, Protection)

            ' The C270 inventory rebuilds each chip's UID from its blocks 0 and 1.
            Dim C270Tags As List(Of ULong) = Nothing
            Assert.True(Reader.C270Inventory(C270Tags))
            Assert.Equal(New ULong() {UID1, UID2}, C270Tags)
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub ISOInventoryTagMemoryDSFIDAndEAS()
        Using Sim As New ReaderSimProcess("px", ReaderS002Tests.TAGS)
            Dim Reader As PxComm = Connect(Sim)
            Reader.TurnRFOn()
            Dim Infos As List(Of ISO.TagInfo) = Nothing
            Assert.True(Reader.ISOWriteDSFID(UID2, &H42, False))
            ' DSFID 42h was written to UID2 before the inventory, so the second TagInfo, which is
            ' UID2's, must carry it.
            Assert.True(Reader.ISOInventory(Infos))
            Assert.Equal(New ULong() {UID1, UID2}, Infos.Select(Function(I) I.UID))
            Assert.Equal(&H42, Infos(1).DSFID)

            ' Unaddressed option-flag writes reach the first tag.
            Dim Written() As Byte = Enumerable.Range(100, 80).Select(Function(i) CByte(i)).ToArray()
            Dim Data() As Byte = Nothing
            Assert.True(Reader.ISOWriteTagBuffer(20, 20, Written, 4, True))
            Assert.True(Reader.ISOReadTagBuffer(UID1, 20, 20, Data))
            Assert.Equal(Written, Data)
            ' Block 0 of UID1 holds the tag file's first data value, 11223344, in that byte order.
            Assert.True(Reader.ISOReadSingleBlock(UID1, 0, Data, 4))
            Assert.Equal(New Byte() {&H11, &H22, &H33, &H44}, Data)

            Dim Response As ISO.ISO15693Response = Nothing
            ' A2h is sent to UID1 first, and only then does A5h to UID1 get a non-error reply. A5h
            ' to UID2, which never got A2h, fails with NoChipFoundInField.
            Assert.True(Reader.ISOCmdExec(PxISO15693CommandFlags.WaitReply, ReaderS002Tests.Nxp(&HA2, UID1), Response))
            Assert.True(Reader.ISOCmdExec(PxISO15693CommandFlags.WaitReply, ReaderS002Tests.Nxp(&HA5, UID1), Response))
            Assert.False(Response.IsError)
            Assert.False(Reader.ISOCmdExec(PxISO15693CommandFlags.WaitReply, ReaderS002Tests.Nxp(&HA5, UID2), Response))
            Assert.Equal(CInt(ErrorId.NoChipFoundInField), Reader.LastStatusCode)
            ' Two tags answer an inventory: that is no single reply.
            Assert.False(Reader.ISOCmdExec(PxISO15693CommandFlags.WaitReply, New ISO.ISO15693Command(ISO.RequestFlags.HighDataRate, ISO.CommandId.Inventory), Response))
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub PxControlBackgroundReadingAndSetOutput()
        Using Sim As New ReaderSimProcess("px", ReaderS002Tests.TAGS)
            ' The control reaches the simulator through the "tcp:" serial port name rather than an
            ' EthernetConnection, with "Px" as its second argument.
            Dim Control As New PxControl(Sim.SerialPortName, "Px")
            ' The handlers only queue what the events carry. The test thread takes the items in
            ' order through ReaderSimProcess.Next and WaitFor, each take limited to 10 s.
            Dim Reads As New BlockingCollection(Of List(Of ULong))
            Dim Status As New BlockingCollection(Of PxControl.ReaderTask)
            Dim Identity As String = Nothing
            AddHandler Control.RFIDTagsRead, Sub(s, TagList) Reads.Add(TagList)
            AddHandler Control.StatusChange, Sub(s, Task) Status.Add(Task)
            AddHandler Control.ReaderInformationChange, Sub(s, Text) Identity = Text
            Control.Start()
            Try
                Control.AutoScanning = True
                ' WaitFor skips reads that do not match, so earlier partial lists do not fail the
                ' test.
                ReaderSimProcess.WaitFor(Reads, Function(L) L.SequenceEqual({UID1, UID2}))
                ' The identity text joins identification and firmware with " : ". The S002 control
                ' reports only the firmware.
                Assert.Equal("LF12041 : 2.1", Identity)
                ' Send returns after the simulator answers OK, and a later scan must then hold
                ' only UID2.
                Sim.Send("DEL E004010012345678")
                ReaderSimProcess.WaitFor(Reads, Function(L) L.SequenceEqual({UID2}))
                Control.SetOutput(True)
                ' After SetOutput is reported, one more read of any content shows that scanning
                ' went on.
                ReaderSimProcess.WaitFor(Status, Function(T) T = PxControl.ReaderTask.SetOutput)
                ReaderSimProcess.WaitFor(Reads, Function(L) True)
            Finally
                ' StopWithWait runs even after a failed assertion, and Stopped must then be
                ' reported before the direct PxComm connection below.
                Control.StopWithWait()
            End Try
            ReaderSimProcess.WaitFor(Status, Function(T) T = PxControl.ReaderTask.Stopped)

            ' The output the control set is what the reader reports afterwards.
            Dim Reader As PxComm = Connect(Sim)
            Dim State As Byte
            Assert.True(Reader.GetIO(State))
            Assert.Equal(1, State)
            Reader.Disconnect()

            ' Over the network: ISO scanning that a Stop interrupted goes on after the next Start.
            Dim Network As New PxControl("127.0.0.1", Sim.Port, "Px")
            AddHandler Network.RFIDTagsRead, Sub(s, TagList) Reads.Add(TagList)
            AddHandler Network.StatusChange, Sub(s, Task) Status.Add(Task)
            Network.Start()
            Try
                Network.ISOAutoScanning = True
                ReaderSimProcess.WaitFor(Reads, Function(L) L.SequenceEqual({UID2}))
                Network.Stop()
                ReaderSimProcess.WaitFor(Status, Function(T) T = PxControl.ReaderTask.Stopped)
                ' Reads is drained after the stop, so the wait after the next Start matches only a
                ' read made after restarting.
                Do While Reads.TryTake(Nothing)
                Loop
                Network.Start()
                ReaderSimProcess.WaitFor(Reads, Function(L) L.SequenceEqual({UID2}))
            Finally
                Network.StopWithWait()
            End Try
        End Using
    End Sub

End Class
