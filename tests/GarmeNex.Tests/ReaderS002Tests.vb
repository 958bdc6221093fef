Imports System.Collections.Concurrent
Imports System.IO
Imports RenleTro.Communications
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.RFID.DalmeLix.S002
Imports ISO = RenleTro.RFID.ISO15693
Imports Xunit

''' <summary>
''' The S002 jobs of the library (S002Comm, S002Control) against ReaderSim playing an S002 reader.
''' </summary>
Public Class ReaderS002Tests

    ''' <summary>
    ''' The UIDs of the two lines of TAGS, in field order.
    ''' </summary>
    Private Const UID1 As ULong = &HE004010012345678UL
    Private Const UID2 As ULong = &HE0040100AABBCCDDUL
    ' Tag 1: blocks 0-1 hold data, blocks 4-5 (C240 block 0 page 2) the C240 password 0 AAAA...h.
    Friend Const TAGS As String = "E004010012345678 ISO15693 11223344 55667788 0000000000000000 AAAAAAAAAAAAAAAA" & vbLf &
                                  "# second tag" & vbLf & "E0040100AABBCCDD C240"

    ''' <summary>
    ''' Each test connects its own S002Comm over TCP to the port the simulator reported.
    ''' </summary>
    Private Shared Function Connect(ByVal Sim As ReaderSimProcess) As S002Comm
        Dim Reader As New S002Comm
        Reader.Connect(New EthernetConnection("127.0.0.1", Sim.Port))
        Return Reader
    End Function

    <Fact>
    Public Sub ConnectIdentifyRFAndTagType()
        Using Sim As New ReaderSimProcess("s002", TAGS)
            Dim Reader As S002Comm = Connect(Sim)
            Assert.True(Reader.IsConnected)
            Assert.Equal("2.1.2", Reader.FirmwareVersion)
            Assert.Equal("LF10149", Reader.ReaderIdentification)

            ' RF off: the reader refuses tag commands.
            Assert.Equal(TagType.NoTag, Reader.CheckTagPresent())
            Assert.Equal(CInt(ErrorId.RF_IS_NOT_ON), Reader.LastStatusCode)
            Assert.True(Reader.TurnRFOn(False))
            Assert.Equal(TagType.ISO15693, Reader.CheckTagPresent())
            Assert.True(Reader.SetTagType(TagType.ALLTags))
            ' A reset turns RF off again.
            Assert.True(Reader.ResetReader())
            Assert.Equal(TagType.NoTag, Reader.CheckTagPresent())
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub SettingsKeepTheirValue_IOStandaloneAndWriteTimings()
        Using Sim As New ReaderSimProcess("s002", TAGS)
            Dim Reader As S002Comm = Connect(Sim)
            Dim OptionTiming, Repetition As Byte
            ' The timing pair 21h, 5 must read back unchanged.
            Assert.True(Reader.ISOSetAlikeWritingRequestTimings(&H21, 5))
            Assert.True(Reader.ISOGetAlikeWritingRequestTimings(OptionTiming, Repetition))
            Assert.Equal(New Byte() {&H21, 5}, New Byte() {OptionTiming, Repetition})

            Dim Setting() As Byte = Nothing
            ' The two-byte IOSetting value 7, 8 must read back unchanged.
            Assert.True(Reader.SetStandaloneMode(StandaloneModeParameter.IOSetting, New Byte() {7, 8}))
            Assert.True(Reader.GetStandaloneModeSetting(StandaloneModeParameter.IOSetting, Setting))
            Assert.Equal(New Byte() {7, 8}, Setting)

            Dim IO As S00xIO = Nothing
            ' Only three IO flags are set. The asserts check that these read back True and that
            ' the unset VIO1 and DIO2 stay False.
            Assert.True(Reader.SetIO(New S00xIO With {.SignalDetectionPin = True, .VIO2 = True, .DIO3 = True}))
            Assert.True(Reader.GetIO(IO))
            Assert.True(IO.SignalDetectionPin AndAlso IO.VIO2 AndAlso IO.DIO3)
            Assert.False(IO.VIO1 OrElse IO.DIO2)
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub InventoryTagMemoryLockAndEAS()
        Using Sim As New ReaderSimProcess("s002", TAGS)
            Dim Reader As S002Comm = Connect(Sim)
            Reader.TurnRFOn(False)
            Dim Tags As List(Of ULong) = Nothing
            Assert.True(Reader.ISOInventory(Tags))
            Assert.Equal(New ULong() {UID1, UID2}, Tags)

            ' The file's blocks, then 9 written blocks read back in two requests (7 + 2 blocks).
            Dim Data() As Byte = Nothing
            ' Blocks 0 and 1 of UID1 are the tag file's 11223344 and 55667788, returned as 8 bytes
            ' in file order.
            Assert.True(Reader.ISOReadTagBuffer(UID1, 0, 2, Data))
            Assert.Equal(New Byte() {&H11, &H22, &H33, &H44, &H55, &H66, &H77, &H88}, Data)
            ' 36 bytes with values 1 to 36 fill 9 blocks of 4 bytes, blocks 6 to 14 of UID2.
            Dim Written() As Byte = Enumerable.Range(1, 36).Select(Function(i) CByte(i)).ToArray()
            Assert.True(Reader.ISOWriteTagBuffer(UID2, 6, 9, Written, 4, False))
            Assert.True(Reader.ISOReadTagBuffer(UID2, 6, 9, Data))
            Assert.Equal(Written, Data)

            ' A locked block refuses writes; DSFID and AFI come back in the system information.
            Assert.True(Reader.ISOLockBlock(UID2, 6, False))
            ' After block 6 is locked, a write to it fails, and LastStatusCode holds the ISO
            ' BlockLocked code.
            Assert.False(Reader.ISOWriteSingleBlock(UID2, 6, New Byte() {0, 0, 0, 0}, 4, False))
            Assert.Equal(CInt(ISO.ErrorId.BlockLocked), Reader.LastStatusCode)
            Assert.True(Reader.ISOWriteDSFID(UID1, &H3C, False))
            Assert.True(Reader.ISOWriteAFI(UID1, &H5A, False))
            Dim Info As ISO.TagInfo = Nothing
            ' ISOGetSystemInfo takes no UID, and the answer must be UID1's, the tag that got DSFID
            ' 3Ch.
            Assert.True(Reader.ISOGetSystemInfo(Info))
            Assert.Equal(UID1, Info.UID)
            Assert.Equal(&H3C, Info.DSFID)

            ' EAS: the alarm answers only while the tag's EAS bit is set.
            Dim Response As ISO.ISO15693Response = Nothing
            ' A2h and then A5h go to UID2, and the A5h reply must not be an error. A5h to UID1,
            ' which got no A2h, fails with NoTagWasRead.
            Assert.True(Reader.ISOCmdExec(S002ISO15693RequestType.ISO15693Request, Nxp(&HA2, UID2), Response))
            Assert.True(Reader.ISOCmdExec(S002ISO15693RequestType.ISO15693Request, Nxp(&HA5, UID2), Response))
            Assert.False(Response.IsError)
            Assert.False(Reader.ISOCmdExec(S002ISO15693RequestType.ISO15693Request, Nxp(&HA5, UID1), Response))
            Assert.Equal(CInt(S002ISO15693Errors.NoTagWasRead), Reader.LastStatusCode)
            ' Two tags answer an inventory: that is no single reply.
            Assert.False(Reader.ISOCmdExec(S002ISO15693RequestType.ISO15693Request, New ISO.ISO15693Command(ISO.RequestFlags.HighDataRate, ISO.CommandId.Inventory), Response))

            ' An empty field is no error: no tags, status 0.
            Sim.Send("DEL E004010012345678")
            Sim.Send("DEL E0040100AABBCCDD")
            ' With both tags deleted, ISOInventory returns False, yet LastStatusCode stays 0.
            Assert.False(Reader.ISOInventory(Tags))
            Assert.Equal(0, Reader.LastStatusCode)
            Reader.Disconnect()
        End Using
    End Sub

    ''' <summary>
    ''' An NXP ICODE SLI custom command (manufacturer code 04h) addressed to UID.
    ''' </summary>
    Friend Shared Function Nxp(ByVal Code As Byte, ByVal UID As ULong) As ISO.ISO15693Command
        ' The command is addressed and the data is the byte 4 followed by the UID. BitConverter
        ' uses machine byte order; on a little-endian machine UID1 becomes 78 56 34 12 00 01 04
        ' E0, for 9 bytes in all.
        Dim Cmd As New ISO.ISO15693Command(ISO.RequestFlags.HighDataRate Or ISO.RequestFlags.AddressMode, CType(Code, ISO.CommandId))
        Cmd.SetData(New Byte() {4}.Concat(BitConverter.GetBytes(UID)).ToArray())
        Return Cmd
    End Function

    <Fact>
    Public Sub C210C240AndC270TagCommands()
        Using Sim As New ReaderSimProcess("s002", TAGS)
            Dim Reader As S002Comm = Connect(Sim)
            Reader.TurnRFOn(False)
            Dim Id, Page As ULong
            ' Both the C210 and the C240 id reads return UID1.
            Assert.True(Reader.C210ReadTagId(Id))
            Assert.Equal(UID1, Id)
            Assert.True(Reader.C240ReadTagId(Id))
            Assert.Equal(UID1, Id)

            Dim Pages() As ULong = Nothing
            ' Page 2 of block 3 is checked twice: read alone, and as Pages(2) of a whole-block
            ' read.
            Assert.True(Reader.C240WriteBlockPage(3, 2, &H1122334455667788UL))
            Assert.True(Reader.C240ReadBlockPage(3, 2, Page))
            Assert.Equal(&H1122334455667788UL, Page)
            Assert.True(Reader.C240ReadBlock(3, Pages))
            Assert.Equal(&H1122334455667788UL, Pages(2))
            ' Clearing the access rights logs in with password 0, then writes 0 to block 0 page 1.
            Assert.True(Reader.C240WriteProtection(&HFFUL))
            Assert.False(Reader.C240CheckPassword(C240Password.Password1, &HAAAAAAAAAAAAAAAAUL))
            Assert.Equal(CInt(ErrorId.INVALID_PASSWORD), Reader.LastStatusCode)
            Assert.True(Reader.C240ClearAccessRights())
            ' After clearing the access rights, the protection read must be 0 even though FFh was
            ' written before.
            Assert.True(Reader.C240ReadProtection(Page))
            Assert.Equal(0UL, Page)

            ' C270: one time slot per tag; a halted tag leaves the selection until a reset quiet.
            Dim Used, Halted, Reserved, Quiet, WithChips, Collision As UShort
            Dim Unselected As Byte
            Dim Total As Integer
            ' An unselected read returns UID1.
            Assert.True(Reader.C270UnselectedReadTag(Id))
            Assert.Equal(UID1, Id)
            ' This select must count both tags, so Total is 2.
            Assert.True(Reader.C270Select(0, 0, 16, Used, Unselected, Total))
            Assert.Equal(2, Total)
            Dim Block() As UInt32 = Nothing
            ' CAFEF00Dh goes to block 4 and must come back as Block(0) of a selected read.
            Assert.True(Reader.C270WriteBlock(4, 3US, &HCAFEF00DUI, Used))
            Assert.True(Reader.C270SelectedReadBlocks(4, 1, 1, Block))
            Assert.Equal(&HCAFEF00DUI, Block(0))
            ' After the halt, a select counts only 1 tag. ResetQuiet reports WithChips 3, and
            ' after Refresh with 2US it reports 2, when a select again finds both tags.
            Assert.True(Reader.C270Halt(1US, Halted))
            Assert.True(Reader.C270Select(0, 0, 16, Used, Unselected, Total))
            Assert.Equal(1, Total)
            Assert.True(Reader.C270ResetQuiet(Reserved, Quiet, WithChips, Collision))
            Assert.Equal(3US, WithChips)
            Assert.True(Reader.C270Refresh(2US, C270RefreshAction.None, Reserved, Quiet, WithChips, Collision))
            Assert.Equal(2US, WithChips)
            Assert.True(Reader.C270Select(0, 0, 16, Used, Unselected, Total))
            Assert.Equal(2, Total)
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub S002ControlAutoScanReportsTheTagsInTheField()
        Using Sim As New ReaderSimProcess("s002", TAGS)
            ' The control reaches the simulator through its "tcp:" serial port name.
            Dim Control As New S002Control(Sim.SerialPortName)
            Dim Reads As New BlockingCollection(Of List(Of ULong))
            Dim Status As New BlockingCollection(Of S002Control.ReaderTask)
            Dim Version As String = Nothing
            AddHandler Control.RFIDTagsRead, Sub(s, TagList) Reads.Add(TagList)
            AddHandler Control.StatusChange, Sub(s, Task) Status.Add(Task)
            AddHandler Control.ReaderInformationChange, Sub(s, Text) Version = Text
            Control.Start()
            Try
                Control.AutoScanning = True
                ' The first status after turning on auto scanning must be AutoInventory. The
                ' version must already have been reported, as the firmware string alone.
                Assert.Equal(S002Control.ReaderTask.AutoInventory, ReaderSimProcess.Next(Status))
                Assert.Equal("2.1.2", Version)
                ReaderSimProcess.WaitFor(Reads, Function(L) L.SequenceEqual({UID1, UID2}))
                ' Each Send waits for the simulator's OK, and the next matching scan shows the
                ' change: UID2 alone, then an empty list, then UID1 alone.
                Sim.Send("DEL E004010012345678")
                ReaderSimProcess.WaitFor(Reads, Function(L) L.SequenceEqual({UID2}))
                Sim.Send("DEL E0040100AABBCCDD")
                ReaderSimProcess.WaitFor(Reads, Function(L) L.Count = 0)
                Sim.Send("ADD E004010012345678")
                ReaderSimProcess.WaitFor(Reads, Function(L) L.SequenceEqual({UID1}))
                Control.AutoScanning = False
                ' Idle must be the very next status after auto scanning is turned off, with no
                ' other task in between.
                Assert.Equal(S002Control.ReaderTask.Idle, ReaderSimProcess.Next(Status))
            Finally
                ' Shutdown runs even after a failed assertion, and Stopped must be the next status
                ' reported.
                Control.Shutdown()
            End Try
            Assert.Equal(S002Control.ReaderTask.Stopped, ReaderSimProcess.Next(Status))
        End Using
    End Sub

End Class

''' <summary>
''' ReaderSim (stubs/ReaderSim, built beside the tests) started with mono for one test: a reader
''' family, the tags of its field and a free port. Dispose ends the process by its id.
''' </summary>
Public Class ReaderSimProcess
    Implements IDisposable

    Private ReadOnly Sim As Process
    ''' <summary>
    ''' The tag text is written to this temp file, the path is passed to ReaderSim, and Dispose
    ''' deletes the file.
    ''' </summary>
    Private ReadOnly TagFile As String = Path.GetTempFileName()
    ''' <summary>
    ''' Every non-null output line of ReaderSim, in order. The constructor takes the READY line and
    ''' each Send takes one OK, so any other line would reach whichever of them reads next.
    ''' </summary>
    Private ReadOnly Lines As New BlockingCollection(Of String)
    Public ReadOnly Port As Integer

    ''' <summary>
    ''' The default port 0 is passed as "--port 0", and the port actually used is read from the
    ''' READY line.
    ''' </summary>
    Public Sub New(ByVal Proto As String, ByVal Tags As String, Optional ByVal Port As Integer = 0)
        File.WriteAllText(TagFile, Tags)
        Dim Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReaderSim.exe")
        ' The test fails here with a message when ReaderSim.exe is not in the test output folder.
        Assert.True(File.Exists(Exe), "ReaderSim.exe is not built beside the tests")
        Dim Info As New ProcessStartInfo("mono", String.Format("""{0}"" --proto {1} --port {2} --tags ""{3}"" --max-seconds 300", Exe, Proto, Port, TagFile))
        ' Redirecting standard input and output needs UseShellExecute False.
        Info.UseShellExecute = False
        Info.RedirectStandardInput = True
        Info.RedirectStandardOutput = True
        Sim = Process.Start(Info)
        ' A null e.Data marks the end of the output stream and is not queued.
        AddHandler Sim.OutputDataReceived, Sub(s, e)
                                               If e.Data IsNot Nothing Then Lines.Add(e.Data)
                                           End Sub
        ' The handler is attached before asynchronous reading starts, so no line is lost.
        Sim.BeginOutputReadLine()
        ' If no line arrives within 10 s, Next fails the assertion and the constructor throws.
        Dim Ready As String = [Next](Lines)
        Assert.StartsWith("READY tcp 127.0.0.1:", Ready)
        Me.Port = CInt(Ready.Split(":"c)(1))
    End Sub

    ''' <summary>
    ''' The name under which the library's serial connection reaches this reader over TCP.
    ''' </summary>
    Public ReadOnly Property SerialPortName As String
        Get
            Return "tcp:127.0.0.1:" & Me.Port
        End Get
    End Property

    ''' <summary>
    ''' An ADD or DEL line on ReaderSim's input; returns once it has taken effect.
    ''' </summary>
    Public Sub Send(ByVal Command As String)
        Sim.StandardInput.WriteLine(Command)
        ' Any line other than OK fails the test, and that line is consumed from Lines.
        Assert.Equal("OK", [Next](Lines))
    End Sub

    Public Shared Function [Next](Of T)(ByVal Items As BlockingCollection(Of T)) As T
        Dim Item As T = Nothing
        ' TryTake waits up to 10000 ms. On a timeout the assertion fails, so the default Item is
        ' never returned.
        Assert.True(Items.TryTake(Item, 10000), "nothing arrived in 10 s")
        Return Item
    End Function

    ''' <summary>
    ''' Takes items until one satisfies Done.
    ''' </summary>
    Public Shared Function WaitFor(Of T)(ByVal Items As BlockingCollection(Of T), ByVal Done As Func(Of T, Boolean)) As T
        ' Items that do not match are discarded. Each take has its own 10 s limit, so no total
        ' limit applies while non-matching items keep arriving.
        Do
            Dim Item As T = [Next](Items)
            If Done(Item) Then Return Item
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' GetProcessById throws ArgumentException once the process is gone, and Kill throws
            ' InvalidOperationException once it has exited. Both are swallowed, and then
            ' WaitForExit is skipped.
            Process.GetProcessById(Sim.Id).Kill()
            Sim.WaitForExit(5000)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException
            ' Already ended.
        End Try
        ' The tag file is deleted whether or not the kill succeeded.
        File.Delete(TagFile)
    End Sub

End Class
