Imports System.Collections.Concurrent
Imports RenleTro.RFID.DalmeLix
Imports RenleTro.RFID.DalmeLix.L400
Imports Xunit

''' <summary>
''' The L400 jobs of the library (L400Comm, L400Control) against ReaderSim playing an L400.
''' </summary>
Public Class ReaderL400Tests

    ''' <summary>
    ''' The tests expect the simulated tag set to hold both tags, with UID1 reported before UID2.
    ''' </summary>
    Private Const UID1 As ULong = &HE004010012345678UL
    Private Const UID2 As ULong = &HE0040100AABBCCDDUL

    ''' <summary>
    ''' Connects over Ethernet to the simulator's local port; callers assert IsConnected where it
    ''' matters.
    ''' </summary>
    Private Shared Function Connect(ByVal Sim As ReaderSimProcess) As L400Comm
        Dim Reader As New L400Comm
        Reader.ConnectEthernet("127.0.0.1", Sim.Port)
        Return Reader
    End Function

    <Fact>
    Public Sub SystemInformationAndHostInterfaceSettings()
        Using Sim As New ReaderSimProcess("l400", ReaderS002Tests.TAGS)
            Dim Reader As L400Comm = Connect(Sim)
            Assert.True(Reader.IsConnected)
            Dim Info As SystemInformation = Nothing
            ' The location set here reads back; the hardware reference and firmware version come
            ' from the simulator.
            Assert.True(Reader.SystemSetInformation("Cart 3", "Bay 1", "tools@example.com"))
            Assert.True(Reader.SystemGetInformation(Info))
            Assert.Equal("SIM-HW", Info.HardwareReference)
            Assert.Equal("1.0.0.0", Info.FirmwareVersion)
            Assert.Equal("Bay 1", Info.ReaderLocation)
            ' The object filled by SystemGetInformation is the one the reader keeps in
            ' ReaderSystemInformation.
            Assert.Same(Info, Reader.ReaderSystemInformation)

            Dim Baud As BaudRates
            Dim Serial As SerialStatus = Nothing
            ' The new baud rate shows both in the serial config and in the serial status.
            Assert.True(Reader.SerialSetConfig(BaudRates.BAUD_38400))
            Assert.True(Reader.SerialGetConfig(Baud))
            Assert.Equal(BaudRates.BAUD_38400, Baud)
            Assert.True(Reader.SerialGetStatus(Serial))
            Assert.Equal(BaudRates.BAUD_38400, Serial.CurrentBaudRate)

            Dim Ethernet As EthernetConfig = Nothing
            Dim EthernetState As EthernetStatus = Nothing
            Dim USB As USBStatus = Nothing
            Assert.True(Reader.EthernetGetConfig(Ethernet))
            ' Before any change, the reported address is the one the test connected to.
            Assert.Equal("127.0.0.1", Ethernet.IPAddressString)
            Assert.True(Reader.EthernetSetConfig(New EthernetConfig With {.IPAddress = &H0A00A8C0UI, .NetworkMask = &HFFFFFFUI}))
            Assert.True(Reader.EthernetGetConfig(Ethernet))
            Assert.Equal("192.168.0.10", Ethernet.IPAddressString)
            Assert.Equal("255.255.255.0", Ethernet.NetworkMaskString)
            Assert.True(Reader.EthernetGetStatus(EthernetState))
            Assert.True(Reader.USBGetStatus(USB))

            Dim Heartbeat As Byte
            Dim Primary, Secondary As UShort
            Assert.True(Reader.HeartbeatSetConfig(30))
            Assert.True(Reader.HeartbeatGetConfig(Heartbeat))
            Assert.Equal(30, Heartbeat)
            ' The primary port in the StxNG status is the simulator's port; the config set next
            ' reads back as 4000 and 4001.
            Assert.True(Reader.StxNGGetStatus(Primary, Secondary))
            Assert.Equal(Sim.Port, CInt(Primary))
            Assert.True(Reader.StxNGSetConfig(4000, 4001))
            Assert.True(Reader.StxNGGetConfig(Primary, Secondary))
            Assert.Equal(New UShort() {4000, 4001}, New UShort() {Primary, Secondary})

            Dim Clock As RTCConfig = Nothing
            ' The clock keeps a two-digit year (2024 reads back as 24) and the other fields as
            ' given.
            Assert.True(Reader.RTCSetConfig(New RTCConfig(New DateTime(2024, 5, 6, 7, 8, 9))))
            Assert.True(Reader.RTCGetConfig(Clock))
            Assert.Equal(New Byte() {24, 5, 6, 7, 8, 9}, New Byte() {Clock.Year, Clock.Month, Clock.Day, Clock.Hours, Clock.Minutes, Clock.Seconds})
            ' Speed bench, loopback and reboot only need to report success.
            Assert.True(Reader.SpeedBench(300))
            Assert.True(Reader.LoopBack(New Byte() {1, 2, 3}))
            Assert.True(Reader.Reboot())
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub PanelPasswordsAndRadio()
        Using Sim As New ReaderSimProcess("l400", ReaderS002Tests.TAGS)
            Dim Reader As L400Comm = Connect(Sim)
            Dim Backlight, Checked, LoggedIn As Boolean
            Dim Mode As LCDMode
            Dim Keys, Count As Byte
            ' Backlight and mode round-trip; the message and keypad read only need to succeed.
            Assert.True(Reader.LCDSetBacklight(True))
            Assert.True(Reader.LCDGetBacklight(Backlight))
            Assert.True(Backlight)
            Assert.True(Reader.LCDSetMode(LCDMode.UserMessage))
            Assert.True(Reader.LCDGetMode(Mode))
            Assert.Equal(LCDMode.UserMessage, Mode)
            Assert.True(Reader.LCDDisplayMessage(LCDLine.FirstLine, "Hello"))
            Assert.True(Reader.KeypadRead(Keys))

            Dim Level As AccessLevel
            ' Once checking is on, a wrong password fails and LastStatusCode holds WrongPassword
            ' cast to StatusCodes.
            Assert.True(Reader.PwdCheckSetConfig(True))
            Assert.True(Reader.PwdCheckGetConfig(Checked))
            Assert.True(Checked)
            Assert.True(Reader.PwdSet(AccessLevel.Administrator, "secret"))
            Assert.False(Reader.PwdLogin("wrong", Level))
            Assert.Equal(CType(ErrorId.WrongPassword, StatusCodes), Reader.LastStatusCode)
            ' The right password logs in at Administrator level; the status reports logged in
            ' until PwdLogout.
            Assert.True(Reader.PwdLogin("secret", Level))
            Assert.Equal(AccessLevel.Administrator, Level)
            Assert.True(Reader.PwdCheckGetStatus(LoggedIn))
            Assert.True(LoggedIn)
            Assert.True(Reader.PwdLogout())
            Assert.True(Reader.PwdCheckGetStatus(LoggedIn))
            Assert.False(LoggedIn)

            Dim Radio As RadioInfo = Nothing
            ' The simulator reports one radio.
            Assert.True(Reader.RadioGetCount(Count))
            Assert.Equal(1, Count)
            Assert.True(Reader.RadioGetInfo(Radio))
            Assert.Equal("SIM-RADIO", Radio.HardwareReference)
            Assert.True(Reader.RadioSaveConfig())
            Assert.True(Reader.RadioLoadConfig())
            Assert.True(Reader.RadioLoadFactoryConfig())
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub RFMultiplexerTagParametersAndReadModes()
        Using Sim As New ReaderSimProcess("l400", ReaderS002Tests.TAGS)
            Dim Reader As L400Comm = Connect(Sim)
            Dim RF As RFConfiguration = Nothing
            ' The asserts show the third and fourth arguments read back as the receive mask (2)
            ' and output power (500 mW).
            Assert.True(Reader.RFSetConfig(New RFConfiguration(TagType.C270, 3UI, 2UI, 500US)))
            Assert.True(Reader.RFGetConfig(RF))
            Assert.Equal(TagType.C270, RF.RFTagType)
            Assert.Equal(2UI, RF.RcvChannelMask)
            Assert.Equal(500US, RF.OutPutPower_mW)

            Dim Count As Byte
            Dim Pattern As MuxPattern = Nothing
            ' Patterns are indexed from zero: index 1 is the second pattern, and index 2 past the
            ' end fails with CommandParameterOutOfRange.
            Assert.True(Reader.MuxClearPatterns())
            Assert.True(Reader.MuxAddPattern(New MuxPattern With {.RFTagType = TagType.ISO15693, .EmitChannelMask = 1, .RcvChannelMask = 1}))
            Assert.True(Reader.MuxAddPattern(New MuxPattern With {.RFTagType = TagType.ISO15693, .EmitChannelMask = 4, .RcvChannelMask = 4, .MaxRounds = 3}))
            Assert.True(Reader.MuxGetNumPatterns(Count))
            Assert.Equal(2, Count)
            Assert.True(Reader.MuxGetPattern(1, Pattern))
            Assert.Equal(4UI, Pattern.EmitChannelMask)
            Assert.Equal(3US, Pattern.MaxRounds)
            Assert.False(Reader.MuxGetPattern(2, Pattern))
            Assert.Equal(CType(ErrorId.CommandParameterOutOfRange, StatusCodes), Reader.LastStatusCode)

            Dim Value As UShort
            ' Tag parameters are kept per tag type: setting parameter 8 for ISO15693 leaves C270's
            ' at 0.
            Assert.True(Reader.TagSetParam(TagType.ISO15693, 8, &HFFFFUS))
            Assert.True(Reader.TagGetParam(TagType.ISO15693, 8, Value))
            Assert.Equal(&HFFFFUS, Value)
            Assert.True(Reader.TagGetParam(TagType.C270, 8, Value))
            Assert.Equal(0US, Value)

            Dim Mask, Supported As TagEventMask
            Dim MultiEvent As Boolean
            Dim ReadMode As ReadModeMask
            ' The event mask round-trips; the supported-mask query only needs to succeed.
            Assert.True(Reader.EventSetMask(TagEventMask.TagNew))
            Assert.True(Reader.EventGetMask(Mask))
            Assert.Equal(TagEventMask.TagNew, Mask)
            Assert.True(Reader.EventGetSupportedMask(Supported, MultiEvent))
            Assert.True(Reader.ReadSetModeMask(ReadModeMask.Multiplexer))
            Assert.True(Reader.ReadGetModeMask(ReadMode))
            Assert.Equal(ReadModeMask.Multiplexer, ReadMode)
            Assert.True(Reader.ReadGetSupportedModeMask(ReadMode))
            ' Mode parameter 2 of the multiplexer mode reads back as 7.
            Assert.True(Reader.ReadSetModeParam(ReadModeMask.Multiplexer, 2, 7))
            Assert.True(Reader.ReadGetModeParam(ReadModeMask.Multiplexer, 2, Value))
            Assert.Equal(7US, Value)

            ' Reading needs the RF field.
            Dim IsOn, Reading As Boolean
            ' ReadStart before TurnRFOn fails with RFFieldIsOFF.
            Assert.False(Reader.ReadStart())
            Assert.Equal(CType(ErrorId.RFFieldIsOFF, StatusCodes), Reader.LastStatusCode)
            Assert.True(Reader.TurnRFOn())
            Assert.True(Reader.RFIsOn(IsOn))
            Assert.True(IsOn)
            Assert.True(Reader.ReadStart())
            Assert.True(Reader.ReadIsReading(Reading))
            Assert.True(Reading)
            ' After ReadStop and TurnRFOff, RFIsOn reports the field off.
            Assert.True(Reader.ReadStop())
            Assert.True(Reader.TurnRFOff())
            Assert.True(Reader.RFIsOn(IsOn))
            Assert.False(IsOn)
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub ISO15693JobsAnswerThroughEventsAndSLIEAS()
        Using Sim As New ReaderSimProcess("l400", ReaderS002Tests.TAGS)
            Dim Reader As L400Comm = Connect(Sim)
            ' Tag UIDs travel most significant byte first, as the tag events give them.
            Dim Tag2() As Byte = BitConverter.GetBytes(UID2).Reverse().ToArray()
            Dim Written() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}
            ' Writing also needs the RF field.
            Assert.False(Reader.ISO15693WriteSingleBlock(4, Written, Tag2))
            Assert.Equal(CType(ErrorId.RFFieldIsOFF, StatusCodes), Reader.LastStatusCode)
            Assert.True(Reader.TurnRFOn())
            ' Blocks hold four bytes here: eight bytes fill blocks 4-5, the reversed eight fill
            ' 6-7, and a four-block read from 4 returns all sixteen in order.
            Assert.True(Reader.ISO15693WriteTagBuffer(4, 2, Written, Tag2))
            Assert.True(Reader.ISO15693WriteMultipleBlocks(6, 2, Written.Reverse().ToArray(), Tag2))
            Dim Data() As Byte = Nothing
            Assert.True(Reader.ISO15693ReadMultipleBlocks(4, 4, Data, Tag2))
            Assert.Equal(Written.Concat(Written.Reverse()).ToArray(), Data)

            ' SLI EAS: the EAS alarm (a raw command) gets an answer only while the bit is set; the
            ' answer comes in the next event poll.
            Dim Events As List(Of TagEvent) = Nothing
            Dim Empty As Boolean
            ' The raw command ends with UID1 from BitConverter.GetBytes, least significant byte
            ' first on a little-endian machine, unlike the reversed Tag2 above.
            Dim Alarm() As Byte = New Byte() {&H22, &HA5, 4}.Concat(BitConverter.GetBytes(UID1)).ToArray()
            Assert.True(Reader.SLIWriteEAS(UID1, True))
            Assert.True(Reader.ISO15693CmdExec(False, Alarm, 0))
            ' The poll reports Empty true, and its first event is a TagRead with TagInfo 0.
            Assert.True(Reader.EventsPoll(Events, Empty))
            Assert.True(Empty)
            Assert.Equal(TagEventType.TagRead, Events(0).EventType)
            Assert.Equal(0US, Events(0).TagInfo)
            Assert.True(Reader.SLIWriteEAS(UID1, False))
            Assert.True(Reader.ISO15693CmdExec(False, Alarm, 0))
            Assert.True(Reader.EventsPoll(Events, Empty))
            ' With the bit cleared, the same command's event carries TagInfo &H100 instead.
            Assert.Equal(&H100US, Events(0).TagInfo)
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub L400ControlAutoScanReportsEachArrivalOnce()
        ' The fixed port 4000 lets the restarted simulator below listen where the control
        ' reconnects; L400Control is given only the host.
        Using Sim As New ReaderSimProcess("l400", ReaderS002Tests.TAGS, 4000)
            Dim Control As New L400Control("127.0.0.1")
            ' Blocking collections let the test thread wait for events raised off the test thread.
            Dim Arrivals As New BlockingCollection(Of ULong)
            Dim Status As New BlockingCollection(Of L400Control.ReaderTask)
            Dim Info As SystemInformation = Nothing
            ' Each NewTagFound event as the tag number its data (most significant byte first) gives.
            AddHandler Control.RFIDTagsRead, Sub(s, TagList) TagList.ForEach(Sub(E) Arrivals.Add(If(E.EventType = TagEventType.NewTagFound, BitConverter.ToUInt64(E.TagData.Reverse().ToArray(), 0), 0UL)))
            AddHandler Control.StatusChange, Sub(s, Task) Status.Add(Task)
            AddHandler Control.ReaderInformationChange, Sub(s, SysInfo) Info = SysInfo
            Control.Start()
            Try
                ' Start-up reports Initializing then Idle, and the reader information has arrived
                ' by then.
                Assert.Equal(L400Control.ReaderTask.Initializing, ReaderSimProcess.Next(Status))
                Assert.Equal(L400Control.ReaderTask.Idle, ReaderSimProcess.Next(Status))
                Assert.Equal("SIM-HW", Info.HardwareReference)
                Control.AutoScanning = True
                Assert.Equal(L400Control.ReaderTask.AutoInventory, ReaderSimProcess.Next(Status))
                Assert.Equal(UID1, ReaderSimProcess.Next(Arrivals))
                Assert.Equal(UID2, ReaderSimProcess.Next(Arrivals))

                ' Only a tag that leaves and comes back is reported again.
                Sim.Send("DEL E0040100AABBCCDD")
                Sim.Send("ADD E0040100AABBCCDD")
                Assert.Equal(UID2, ReaderSimProcess.Next(Arrivals))

                ' The link is lost while scanning: once the worker has reconnected, it scans again.
                Sim.Dispose()
                Using Again As New ReaderSimProcess("l400", ReaderS002Tests.TAGS, 4000)
                    ' Entries before UID1's new arrival are skipped; after the reconnect both tags
                    ' count as new arrivals again.
                    ReaderSimProcess.WaitFor(Arrivals, Function(UID) UID = UID1)
                    Assert.Equal(UID2, ReaderSimProcess.Next(Arrivals))
                    ' Turning scanning off returns the control to Idle with no further arrivals.
                    Control.AutoScanning = False
                    ReaderSimProcess.WaitFor(Status, Function(Task) Task = L400Control.ReaderTask.Idle)
                    Assert.Equal(0, Arrivals.Count)
                    Control.Shutdown()
                End Using
            Finally
                ' The Finally makes sure Shutdown also runs when an assertion above fails.
                Control.Shutdown()
            End Try
            ' Shutdown ends with a Stopped status.
            ReaderSimProcess.WaitFor(Status, Function(Task) Task = L400Control.ReaderTask.Stopped)
        End Using
    End Sub

End Class
