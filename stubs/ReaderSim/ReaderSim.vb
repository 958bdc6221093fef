' Stand-in for the RFID readers that RenleTro.RFID.DalmeLix drives, none of which is attached to
' these machines: it plays one reader on 127.0.0.1, an S001/S002/S003, S004 or Px reader speaking
' StxE2 frames or an L400 speaking StxNG frames, and answers the commands the library sends with
' the library's own command, error and tag type ids. One client at a time; after a disconnect it
' accepts the next.
'
' Switches:
'   --proto s002|s001|s003|s004|px|l400   the reader family (default s002)
'   --port N          TCP port, 0 for any free one. Defaults: l400 4000 (L400Control's fixed port),
'                     s001/s002/s003 4002 (stubs/FTDI's FTDI_SIM_PORT), px 4003, s004 4004
'   --tags FILE       the tags in the field (format below), read again whenever the file changes
'   --max-seconds N   stop after N seconds
' It prints "READY tcp 127.0.0.1:<port>" once listening, and stops when its standard input closes
' or its time is up.
'
' Tag file: one tag a line; blank lines and lines starting with # are skipped.
'   <UID in 16 hex digits> [<TagType name>] [<hex bytes>...]
'   e.g.  E004010012345678 ISO15693 11223344 55667788
' The type (default ISO15693) is what chip detection reports. The hex bytes fill the tag's 256
' bytes of memory from the start. Views of that memory: ISO 15693 block n is bytes 4n to 4n+3;
' C240 page p of block b is the 8 bytes from (4b+p)*8, except that page 0 of block 0 is the UID
' (pages 2 and 3 of block 0 are the passwords); C270 block n is bytes 4n to 4n+3, except that
' blocks 0 and 1 are the UID's low and high 32 bits. When the file changes, the tags it lists are
' the field again: new ones enter, missing ones leave, the others keep their state.
'
' Standard input, one command a line, each answered "OK" (or "ERROR <reason>") on standard output:
'   ADD <a tag line as in the file>   a tag enters the field (or replaces the one with its UID)
'   DEL <UID>                         a tag leaves the field
'
' Behaviour kept between commands: RF on/off (tag commands need it on), each tag's memory, AFI,
' DSFID, locked blocks and EAS bit, C270 halted tags, and a settings table in which a set command
' stores the value that the matching get returns. The L400 reports each tag once per arrival in
' the field (and again after READ_START), as NewTagFound events of EVENTS_POLL while reading; its
' ISO 15693 jobs answer through a TagRead event on the next poll.

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports RenleTro.RFID.DalmeLix
Imports ISO = RenleTro.RFID.ISO15693
Imports S2 = RenleTro.RFID.DalmeLix.S002
Imports S4 = RenleTro.RFID.DalmeLix.S004
Imports P = RenleTro.RFID.DalmeLix.Px
Imports L4 = RenleTro.RFID.DalmeLix.L400

Module ReaderSim

    Private Const MEMORY_SIZE As Integer = 256
    Private Const MAX_EVENTS_PER_POLL As Integer = 4
    ' NXP ICODE SLI custom commands (manufacturer code 04h in front of the UID).
    Private Const NXP_SET_EAS As Byte = &HA2
    Private Const NXP_RESET_EAS As Byte = &HA3
    Private Const NXP_EAS_ALARM As Byte = &HA5

    Private Class Tag
        Public UID As ULong
        Public Type As TagType = TagType.ISO15693
        Public Memory(MEMORY_SIZE - 1) As Byte
        ' ISO block numbers, -1 for the AFI and -2 for the DSFID.
        Public Locked As New HashSet(Of Integer)
        Public AFI As Byte
        Public DSFID As Byte
        Public EAS As Boolean
        Public Halted As Boolean
        Public Reported As Boolean
    End Class

    ''' <summary>
    ''' Thrown by a command handler to answer with the reader's error id instead of a reply.
    ''' </summary>
    Private Class ReaderError
        Inherits Exception
        Public ReadOnly Id As Integer
        Public Sub New(ByVal Id As Integer)
            Me.Id = Id
        End Sub
    End Class

    Private Proto As String = "s002"
    Private Port As Integer = -1
    Private TagFile As String = Nothing
    Private ReadOnly Started As DateTime = DateTime.Now
    ' The field; every access holds its lock.
    Private ReadOnly Field As New List(Of Tag)
    Private ReadOnly Settings As New Dictionary(Of String, Byte())
    Private ReadOnly Events As New Queue(Of Byte())
    Private ReadOnly Patterns As New List(Of Byte())
    Private ReadOnly Passwords As New Dictionary(Of Byte, String)
    Private RFOn As Boolean
    Private Reading As Boolean
    Private LoggedIn As Boolean
    Private EventNum As Integer
    Private ReadCount As UInteger
    Private WriteCount As UInteger

    Sub Main(ByVal Args() As String)
        Dim MaxSeconds As Integer = 0
        For i As Integer = 0 To Args.Length - 2 Step 2
            Select Case Args(i)
                Case "--proto" : Proto = Args(i + 1).ToLowerInvariant()
                Case "--port" : Port = CInt(Args(i + 1))
                Case "--tags" : TagFile = Args(i + 1)
                Case "--max-seconds" : MaxSeconds = CInt(Args(i + 1))
            End Select
        Next
        If Port < 0 Then Port = If(Proto = "l400", 4000, If(Proto = "px", 4003, If(Proto = "s004", 4004, 4002)))
        Dim FileTime As DateTime = LoadTagFile(DateTime.MinValue)

        Dim Listener As New TcpListener(IPAddress.Loopback, Port)
        Listener.Start()
        Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        InitSettings()
        Console.WriteLine("READY tcp 127.0.0.1:" & Port)

        Background(Sub()
                       Dim Line As String = Console.ReadLine()
                       Do While Line IsNot Nothing
                           Command(Line)
                           Line = Console.ReadLine()
                       Loop
                       Environment.Exit(0)
                   End Sub)
        Background(Sub()
                       Do
                           Thread.Sleep(500)
                           If MaxSeconds > 0 AndAlso (DateTime.Now - Started).TotalSeconds >= MaxSeconds Then Environment.Exit(0)
                           FileTime = LoadTagFile(FileTime)
                       Loop
                   End Sub)

        Do
            Using Client As TcpClient = Listener.AcceptTcpClient()
                Serve(Client.GetStream())
            End Using
        Loop
    End Sub

    Private Sub Background(ByVal Work As ThreadStart)
        Dim Worker As New Thread(Work)
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    ''' <summary>
    ''' Answers each complete frame from the client with one write, until the client goes away.
    ''' </summary>
    Private Sub Serve(ByVal Stream As NetworkStream)
        Dim Held() As Byte = {}
        Dim Buffer(1023) As Byte
        Try
            Do
                Dim Count As Integer = Stream.Read(Buffer, 0, Buffer.Length)
                If Count <= 0 Then Return
                Held = Held.Concat(Buffer.Take(Count)).ToArray()
                Do
                    Dim Reply() As Byte
                    SyncLock Field
                        Reply = If(Proto = "l400", StxNGExchange(Held), StxE2Exchange(Held))
                    End SyncLock
                    If Reply Is Nothing Then Exit Do
                    Stream.Write(Reply, 0, Reply.Length)
                Loop
            Loop
        Catch ex As IOException
        End Try
    End Sub

#Region "Tags"
    Private Function ParseHex(ByVal Text As String) As Byte()
        Return Enumerable.Range(0, Text.Length \ 2).Select(Function(i) Convert.ToByte(Text.Substring(2 * i, 2), 16)).ToArray()
    End Function

    ''' <summary>
    ''' One tag line: UID, optional TagType name, memory bytes in hex. Nothing for a blank or
    ''' comment line.
    ''' </summary>
    Private Function ParseTag(ByVal Line As String) As Tag
        Dim Words As List(Of String) = Line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries).ToList()
        If Words.Count = 0 OrElse Words(0).StartsWith("#") Then Return Nothing
        Dim T As New Tag With {.UID = Convert.ToUInt64(Words(0), 16)}
        Words.RemoveAt(0)
        If Words.Count > 0 AndAlso [Enum].GetNames(GetType(TagType)).Contains(Words(0), StringComparer.OrdinalIgnoreCase) Then
            T.Type = CType([Enum].Parse(GetType(TagType), Words(0), True), TagType)
            Words.RemoveAt(0)
        End If
        Dim Memory() As Byte = ParseHex(String.Concat(Words))
        Array.Copy(Memory, T.Memory, Math.Min(Memory.Length, MEMORY_SIZE))
        Return T
    End Function

    ''' <summary>
    ''' Reads the tag file when its time stamp is not Seen. Returns the time stamp read.
    ''' </summary>
    Private Function LoadTagFile(ByVal Seen As DateTime) As DateTime
        Try
            If TagFile Is Nothing OrElse Not File.Exists(TagFile) OrElse File.GetLastWriteTimeUtc(TagFile) = Seen Then Return Seen
            Dim Time As DateTime = File.GetLastWriteTimeUtc(TagFile)
            Dim Listed As List(Of Tag) = File.ReadAllLines(TagFile).Select(AddressOf ParseTag).Where(Function(T) T IsNot Nothing).ToList()
            SyncLock Field
                Field.RemoveAll(Function(T) Not Listed.Any(Function(L) L.UID = T.UID))
                Field.AddRange(Listed.Where(Function(L) Not Field.Any(Function(T) T.UID = L.UID)).ToList())
            End SyncLock
            Return Time
        Catch ex As Exception
            ' A file caught in the middle of being written is read on the next look.
            Return Seen
        End Try
    End Function

    Private Sub Command(ByVal Line As String)
        Try
            Dim Words() As String = Line.Trim().Split({" "c}, 2)
            SyncLock Field
                Select Case Words(0).ToUpperInvariant()
                    Case "ADD"
                        Dim T As Tag = ParseTag(Words(1))
                        Field.RemoveAll(Function(X) X.UID = T.UID)
                        Field.Add(T)
                    Case "DEL"
                        Dim UID As ULong = Convert.ToUInt64(Words(1).Trim(), 16)
                        Field.RemoveAll(Function(X) X.UID = UID)
                    Case Else
                        Throw New ArgumentException("unknown command")
                End Select
            End SyncLock
            Console.WriteLine("OK")
        Catch ex As Exception
            Console.WriteLine("ERROR " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The tags the StxE2 reader reaches: RF must be on.
    ''' </summary>
    Private Function Present() As List(Of Tag)
        If Not RFOn Then Throw StxE2Error(S2.ErrorId.RF_IS_NOT_ON, P.ErrorId.RFIsNotOn, S4.ErrorId.RfNotOn)
        Return Field
    End Function

    Private Function FirstTag() As Tag
        If Present().Count = 0 Then Throw StxE2Error(S2.ErrorId.C210_NO_CHIP_IN_FIELD, P.ErrorId.NoChipFoundInField, S4.ErrorId.NoChipFound)
        Return Field(0)
    End Function

    Private Function Detect() As Byte
        Return If(Present().Count > 0, Field(0).Type, TagType.NoTag)
    End Function

    ''' <summary>
    ''' The UID as the air sends it (least significant byte first), or reversed for the readers'
    ''' own most-significant-first fields.
    ''' </summary>
    Private Function UIDBytes(ByVal T As Tag, Optional ByVal MostSignificantFirst As Boolean = False) As Byte()
        Dim Bytes() As Byte = BitConverter.GetBytes(T.UID)
        If MostSignificantFirst Then Array.Reverse(Bytes)
        Return Bytes
    End Function

    Private Function Prefix(ByVal First As Byte, ByVal Rest As IEnumerable(Of Byte)) As Byte()
        Return New Byte() {First}.Concat(Rest).ToArray()
    End Function

    ''' <summary>
    ''' A 16-bit reader field, most significant byte first.
    ''' </summary>
    Private Function U16(ByVal Value As Integer) As Byte()
        Return New Byte() {CByte((Value >> 8) And &HFF), CByte(Value And &HFF)}
    End Function

    ''' <summary>
    ''' A set (data beyond the key) stores its value and is acknowledged; a get (the key alone)
    ''' returns the value last stored under that key, or the power-on value.
    ''' </summary>
    Private Function Setting(ByVal Name As String, ByVal D() As Byte, ByVal KeyLength As Integer) As Byte()
        Dim Key As String = Name & ":" & BitConverter.ToString(D.Take(KeyLength).ToArray())
        If D.Length > KeyLength Then
            Settings(Key) = D.Skip(KeyLength).ToArray()
            Return New Byte() {}
        End If
        Return If(Settings.ContainsKey(Key), Settings(Key), Settings(Name))
    End Function

    Private Sub InitSettings()
        ' Power-on values, under the get command's name: name=hex.
        For Each Value As String In {
                "StandaloneMode=00", "ISOAlikeWritingTiming=0000", "IO=" & If(Proto = "px", "00", "0000"),
                "STANDALONE_SETTINGS=30", "RF_POWER=01", "SERIAL_GET_CONFIG=" & CByte(L4.BaudRates.BAUD_115200).ToString("X2"),
                "ETHERNET_GET_CONFIG=007F000001FF0000000000000000000000", "HEARTBEAT_GET_CONFIG=00",
                "PWD_CHECK_GET_CONFIG=00", "SYSTEM_SET_INFORMATION=000000", "LCD_BACKLIGHT=00",
                "LCD_MODE=" & CByte(L4.LCDMode.OFF).ToString("X2"), "TAG_GET_PARAM=0000", "EVENT_GET_MASK=00000000",
                "READ_GET_MODE_MASK=0000", "READ_GET_MODE_PARAM=0000"}
            Settings(Value.Split("="c)(0)) = ParseHex(Value.Split("="c)(1))
        Next
        Dim Clock As DateTime = DateTime.Now
        Settings("RTC_GET_CONFIG") = New Byte() {CByte(Clock.Year - L4.RTCConfig.BASE_YEAR), CByte(Clock.Month), CByte(Clock.Day), CByte(Clock.Hour), CByte(Clock.Minute), CByte(Clock.Second)}
        Settings("STXNG_GET_CONFIG") = BitConverter.GetBytes(CUShort(Port)).Concat(New Byte(1) {}).ToArray()
        ' RF_GET_CONFIG: the RFConfiguration defaults in RF_SET_CONFIG's field order.
        Dim RF As New L4.RFConfiguration()
        Dim Fields As New StxNGPayload()
        Fields.AppendData(CByte(RF.RFTagType))
        Fields.AppendData(RF.EmitChannelMask)
        Fields.AppendData(RF.RcvChannelMask)
        Fields.AppendData(0UI)
        Fields.AppendData(RF.OutPutPower_mW)
        Settings("RF_GET_CONFIG") = Fields.Data
    End Sub
#End Region

#Region "StxE2: S001/S002/S003, S004, Px"
    ''' <summary>
    ''' Takes one command frame from the front of Held and builds the reply frame, of the same
    ''' frame type: a fixed layout, or the variable layout (chunks closed by FFh) for a reply of
    ''' several records. Nothing while no complete frame is held.
    ''' </summary>
    Private Function StxE2Exchange(ByRef Held() As Byte) As Byte()
        Dim Before() As Byte = Held
        Dim Cmd As StxE2Frame = StxE2Frame.TryParse(Held)
        If Cmd Is Nothing Then Return Nothing
        Dim HasCRC As Boolean = Cmd.FrameType = StxE2Frame.StxE2FrameType.NOTADDRESSED
        Dim Length As Integer = Before.Length - Held.Length
        If HasCRC AndAlso StxE2Frame.CalcCRC(Before, 1, Length - 3) <> ((CInt(Before(Length - 2)) << 8) Or Before(Length - 1)) Then
            Console.Error.WriteLine("CRC mismatch in command {0:X2}h", Cmd.FrameId)
        End If

        Dim Id As Byte = Cmd.FrameId
        Dim Result As Object
        Try
            Result = StxE2Command(Id, If(Cmd.Data.Count > 0, Cmd.Data(0), New Byte() {}))
        Catch ex As ReaderError
            Id = CByte(ex.Id)
            Result = New Byte() {}
        Catch ex As Exception
            ' Data the command cannot be read from.
            Id = StxE2Error(S2.ErrorId.INCORRECT_NUM_OF_DATA, P.ErrorId.IncorrectNumberOfData, S4.ErrorId.IncorrectNumberOfData).Id
            Result = New Byte() {}
        End Try

        Dim Bytes As New List(Of Byte) From {Cmd.Header, Id}
        If TypeOf Result Is List(Of Byte()) Then
            Bytes.Add(&HFF)
            For Each Chunk As Byte() In CType(Result, List(Of Byte()))
                Bytes.Add(CByte(Chunk.Length))
                Bytes.AddRange(Chunk)
            Next
            Bytes.Add(&HFF)
        Else
            Bytes.Add(CByte(CType(Result, Byte()).Length))
            Bytes.AddRange(CType(Result, Byte()))
        End If
        If HasCRC Then Bytes.AddRange(U16(StxE2Frame.CalcCRC(Bytes.ToArray(), 1, Bytes.Count - 1)))
        Return Bytes.ToArray()
    End Function

    ''' <summary>
    ''' The error the current StxE2 family sends for a condition they share (the ids are equal).
    ''' </summary>
    Private Function StxE2Error(ByVal S002Id As S2.ErrorId, ByVal PxId As P.ErrorId, ByVal S004Id As S4.ErrorId) As ReaderError
        Return New ReaderError(If(Proto = "px", CInt(PxId), If(Proto = "s004", CInt(S004Id), CInt(S002Id))))
    End Function

    ''' <summary>
    ''' A Byte() is a fixed-layout reply, a List(Of Byte()) a variable-layout one.
    ''' </summary>
    Private Function StxE2Command(ByVal Id As Byte, ByVal D() As Byte) As Object
        Select Case Proto
            Case "px" : Return PxCommand(CType(Id, P.CommandId), D)
            Case "s004" : Return S004Command(CType(Id, S4.CommandId), D)
            Case Else : Return S002Command(CType(Id, S2.CommandId), D)
        End Select
    End Function

    ''' <summary>
    ''' Identification: [major][minor] and the reader type in ASCII.
    ''' </summary>
    Private Function Identity() As Byte()
        Dim Name As String
        Select Case Proto
            Case "s001" : Name = "LF10149-S01R2"
            Case "s003" : Name = "LF11662"
            Case "px" : Name = "LF12041"
            Case "s004" : Name = "S004SIM"
            Case Else : Name = "LF10149"
        End Select
        Return New Byte() {2, 1}.Concat(Text.Encoding.ASCII.GetBytes(Name)).ToArray()
    End Function

    Private Function S002Command(ByVal Id As S2.CommandId, ByVal D() As Byte) As Object
        Select Case Id
            Case S2.CommandId.GetReaderType
                Return New Byte() {0, 0, 0, If(Proto = "s001", S2.S00xReader.S001, If(Proto = "s003", S2.S00xReader.S003, S2.S00xReader.S002))}
            Case S2.CommandId.S00xGetVersion : Return Identity()
            Case S2.CommandId.ReaderReset, S2.CommandId.TurnRFOff : RFOn = False
            Case S2.CommandId.TurnRFOn : RFOn = True
            Case S2.CommandId.SetTagType : Return New Byte() {If(D(0) = TagType.CAuto, Detect(), D(0))}
            Case S2.CommandId.IO
                ' Set: [02h if signal detection][VIO1-4 in bits 0-3, DIO1-4 in bits 4-7]. Get: the
                ' four bytes S00xIO.TryParse reads.
                If D.Length > 0 Then Return Setting("IO", D, 0)
                Dim S() As Byte = Setting("IO", D, 0)
                Return New Byte() {CByte(If(S(0) = 2, &H80, 0) Or (S(1) And &HF)), CByte(S(1) >> 4), 0, 0}
            Case S2.CommandId.StandaloneMode : Return Setting(Id.ToString(), D, 1)
            Case S2.CommandId.ISOAlikeWritingTiming : Return Setting(Id.ToString(), D, 0)
            Case S2.CommandId.C210ReadTagId : Return UIDBytes(FirstTag())
            Case S2.CommandId.C240ReadTagId : Return C240Page(FirstTag(), 0)
            Case S2.CommandId.C240ReadBlock : Return C240Read(D)
            Case S2.CommandId.C240WriteBlock : Return C240Write(D)
            Case S2.CommandId.C240EnterPassword : Return C240Password(D, S2.ErrorId.INVALID_PASSWORD)
            Case S2.CommandId.ISOCmdExec
                ' [request type][ISO flags][ISO command][ISO data]; each reply record starts with
                ' the reader's status.
                If D(2) = ISO.CommandId.Inventory Then Return Inventory()
                Dim Reply() As Byte = IsoExec(D(2), D.Skip(3).ToArray(), Present())
                Return If(Reply Is Nothing, New Byte() {S2.S002ISO15693Errors.NoTagWasRead}, Prefix(S2.S002ISO15693Errors.NoError, Reply))
            Case S2.CommandId.C270ReadBlocks
                ' [first][count] and [time slot] (selected) or [family][application] (unselected).
                Return C270Blocks(If(D.Length = 3, Present()(D(2)), FirstTag()), D(0), D(1))
            Case S2.CommandId.C270Select
                ' [family][application][time slots] -> [slots used][chips left unselected]
                Dim Used As Integer = Slots(Function(T) Not T.Halted, D(2))
                Return U16(Used).Concat({CByte(Slots(Function(T) Not T.Halted, D(2), True))}).ToArray()
            Case S2.CommandId.C270WriteBlock
                ' [block][4 bytes][slots] -> [slots written]
                Dim Written As Integer = Slots(Function(T) True, 16) And ((CInt(D(5)) << 8) Or D(6))
                For i As Integer = 0 To 15
                    If (Written >> i And 1) = 1 Then Array.Copy(D, 1, Field(i).Memory, D(0) * 4, 4)
                Next
                Return U16(Written)
            Case S2.CommandId.C270Halt
                Dim Halted As Integer = Slots(Function(T) Not T.Halted, 16) And ((CInt(D(0)) << 8) Or D(1))
                For i As Integer = 0 To 15
                    If (Halted >> i And 1) = 1 Then Field(i).Halted = True
                Next
                Return U16(Halted)
            Case S2.CommandId.C270Refresh, S2.CommandId.C270ResetQuiet
                ' Refresh: [time slots][action], answered for those slots; reset quiet: all slots.
                ' -> [reserved slots][quiet slots][slots with chips][collision slots]
                Dim Mask As Integer = If(Id = S2.CommandId.C270Refresh, (CInt(D(0)) << 8) Or D(1), &HFFFF)
                If Id = S2.CommandId.C270ResetQuiet Then Present().ForEach(Sub(T) T.Halted = False)
                Return U16(0).Concat(U16(Slots(Function(T) T.Halted, 16) And Mask)).Concat(U16(Slots(Function(T) True, 16) And Mask)).Concat(U16(0)).ToArray()
            Case Else : Throw New ReaderError(S2.ErrorId.UNKNOWN_COMMAND)
        End Select
        Return New Byte() {}
    End Function

    Private Function PxCommand(ByVal Id As P.CommandId, ByVal D() As Byte) As Object
        Select Case Id
            Case P.CommandId.BUS_ID : Return Identity()
            Case P.CommandId.RESET_READER, P.CommandId.RF_OFF : RFOn = False
            Case P.CommandId.RF_ON : RFOn = True
            Case P.CommandId.RF_POWER : Return Setting(Id.ToString(), D, 0)
            Case P.CommandId.DETECT_CHIP : Return New Byte() {Detect()}
            Case P.CommandId.IO : Return Setting(Id.ToString(), D, 0)
            Case P.CommandId.STANDALONE_SETTINGS : Return Setting(Id.ToString(), D, 1)
            Case P.CommandId.C240_READ : Return C240Read(D)
            Case P.CommandId.C240_WRITE : Return C240Write(D)
            Case P.CommandId.C240_PASSWORD : Return C240Password(D, P.ErrorId.InvalidPassword)
            Case P.CommandId.ISO15693
                ' [request flags][ISO flags][ISO command][ISO data]; a reply record is the bare
                ' tag reply.
                If D(2) = ISO.CommandId.Inventory Then Return Inventory()
                Dim Reply() As Byte = IsoExec(D(2), D.Skip(3).ToArray(), Present())
                If Reply Is Nothing Then Throw New ReaderError(P.ErrorId.NoChipFoundInField)
                Return Reply
            Case P.CommandId.C270_INVENTORY
                ' [00][00][family][application][slots][count-1][first][max rounds][max chips]:
                ' for at most max chips, one record per block read, the chip's blocks in turn.
                Return Present().Where(Function(T) Not T.Halted).Take(D(8)).SelectMany(
                    Function(T) Enumerable.Range(D(6), D(5) + 1).Select(Function(Block) C270Blocks(T, Block, 1))).ToList()
            Case Else : Throw New ReaderError(P.ErrorId.UnknownCommand)
        End Select
        Return New Byte() {}
    End Function

    Private Function S004Command(ByVal Id As S4.CommandId, ByVal D() As Byte) As Object
        Select Case Id
            Case S4.CommandId.GetReaderInfo : Return Identity()
            Case S4.CommandId.ResetReader, S4.CommandId.RFOff : RFOn = False
            Case S4.CommandId.RFOn : RFOn = True
            Case S4.CommandId.DetectChip
                ' [mode] -> [type], and with ReadID the UID after it.
                If D(0) = S4.DetectionMode.DoNotReadID OrElse Detect() = TagType.NoTag Then Return New Byte() {Detect()}
                Return Prefix(Detect(), UIDBytes(Field(0)))
            Case S4.CommandId.ISOCmdExec
                ' [request flags][ISO flags][ISO command][ISO data]; with the ISO option flag the
                ' record starts with a success byte. The address flag says whether a UID is sent.
                If D(2) = ISO.CommandId.Inventory Then Return Inventory()
                Dim Reply() As Byte = IsoExec(D(2), D.Skip(3).ToArray(), Present(), (D(1) And ISO.RequestFlags.UID) <> 0)
                If Reply Is Nothing Then Throw New ReaderError(S4.ErrorId.NoChipFound)
                Return If((D(1) And ISO.RequestFlags.ISOCmdSet) <> 0, Prefix(ISO.IsoResponseFlagValue.Success, Reply), Reply)
            Case Else : Throw New ReaderError(S4.ErrorId.UnknownCommand)
        End Select
        Return New Byte() {}
    End Function

    ''' <summary>
    ''' One record per tag in the field: [status][response flags][DSFID][UID].
    ''' </summary>
    Private Function Inventory() As List(Of Byte())
        Return Present().Select(Function(T) New Byte() {0, 0, T.DSFID}.Concat(UIDBytes(T)).ToArray()).ToList()
    End Function

    ''' <summary>
    ''' The time slot mask of the tags in the field that Pick accepts: slot i is the field's i-th
    ''' tag, below Count slots. Beyond gives the number of accepted tags past the slots instead.
    ''' </summary>
    Private Function Slots(ByVal Pick As Func(Of Tag, Boolean), ByVal Count As Integer, Optional ByVal Beyond As Boolean = False) As Integer
        Dim Mask As Integer = 0
        Dim Past As Integer = 0
        For i As Integer = 0 To Present().Count - 1
            If Pick(Field(i)) Then
                If i < Math.Min(Count, 16) Then Mask = Mask Or (1 << i) Else Past += 1
            End If
        Next
        Return If(Beyond, Past, Mask)
    End Function

    ''' <summary>
    ''' C240 page number 4*block+page: page 0 is the UID (most significant byte first).
    ''' </summary>
    Private Function C240Page(ByVal T As Tag, ByVal Page As Integer) As Byte()
        If Page = 0 Then Return UIDBytes(T, True)
        Return T.Memory.Skip(Page * 8).Take(8).ToArray()
    End Function

    ''' <summary>
    ''' [block &lt;&lt; 4 | page][pages] -> the pages from there on.
    ''' </summary>
    Private Function C240Read(ByVal D() As Byte) As Byte()
        Dim T As Tag = FirstTag()
        Dim First As Integer = (D(0) >> 4) * 4 + (D(0) And 3)
        ReadCount += 1UI
        Return Enumerable.Range(First, D(1)).SelectMany(Function(Page) C240Page(T, Page)).ToArray()
    End Function

    ''' <summary>
    ''' [block &lt;&lt; 4 | 8 | page][8 bytes]
    ''' </summary>
    Private Function C240Write(ByVal D() As Byte) As Byte()
        Array.Copy(D, 1, FirstTag().Memory, ((D(0) >> 4) * 4 + (D(0) And 3)) * 8, 8)
        WriteCount += 1UI
        Return New Byte() {}
    End Function

    ''' <summary>
    ''' [slot + 8][8 bytes]: slot s's password is page 2+s of block 0.
    ''' </summary>
    Private Function C240Password(ByVal D() As Byte, ByVal WrongPassword As Integer) As Byte()
        If Not C240Page(FirstTag(), 2 + D(0) - 8).SequenceEqual(D.Skip(1).Take(8)) Then Throw New ReaderError(WrongPassword)
        Return New Byte() {}
    End Function

    Private Function C270Blocks(ByVal T As Tag, ByVal First As Integer, ByVal Count As Integer) As Byte()
        ReadCount += 1UI
        Return Enumerable.Range(First, Count).SelectMany(
            Function(Block) If(Block < 2, BitConverter.GetBytes(CUInt((T.UID >> (32 * Block)) And &HFFFFFFFFUL)).Reverse(), T.Memory.Skip(Block * 4).Take(4))).ToArray()
    End Function
#End Region

#Region "ISO 15693"
    ''' <summary>
    ''' One ISO 15693 request (command code and its data) to the tags in the field: the reply of the
    ''' tag it reaches, [response flags][data], or Nothing when no tag answers. A request is
    ''' addressed when it is long enough to hold a UID (least significant byte first) before its own
    ''' parameters, or when Addressed (the S004's address flag) says so: its first 8 bytes are then
    ''' read as the UID, and a request too short for one is refused.
    ''' </summary>
    Private Function IsoExec(ByVal Cmd As Byte, ByVal D() As Byte, ByVal Tags As List(Of Tag), Optional ByVal Addressed As Boolean = False) As Byte()
        ' NXP custom commands carry the IC manufacturer code before the UID.
        Dim At As Integer = If(Cmd >= &HA0, 1, 0)
        Dim ParamLength As Integer
        Select Case Cmd
            Case ISO.CommandId.WriteSingleBlock : ParamLength = 5
            Case ISO.CommandId.ReadMultipleBlocks, ISO.CommandId.GetMultipleBlockSecurityStatus : ParamLength = 2
            Case ISO.CommandId.WriteMultipleBlocks
                ' [first][count-1] and 4 bytes a block: exactly that length is unaddressed.
                ParamLength = If(D.Length = 2 + (D(1) + 1) * 4, D.Length, 2)
            Case ISO.CommandId.LockAFI, ISO.CommandId.LockDSFID, ISO.CommandId.GetSystemInfo, Is >= &HA0 : ParamLength = 0
            Case Else : ParamLength = 1
        End Select
        Dim T As Tag = Tags.FirstOrDefault()
        If Addressed OrElse D.Length - At >= 8 + ParamLength Then
            Dim UID As ULong = BitConverter.ToUInt64(D, At)
            T = Tags.Find(Function(X) X.UID = UID)
            At += 8
        End If
        If T Is Nothing Then Return Nothing

        Select Case Cmd
            Case ISO.CommandId.ReadSingleBlock
                ' S004 and Px readers send a single block last byte first.
                Dim Block() As Byte = ReadBlocks(T, D(At), 1)
                If (Proto = "s004" OrElse Proto = "px") AndAlso Block.Length = 5 Then Array.Reverse(Block, 1, 4)
                Return Block
            Case ISO.CommandId.ReadMultipleBlocks : Return ReadBlocks(T, D(At), D(At + 1) + 1)
            Case ISO.CommandId.WriteSingleBlock : Return WriteBlocks(T, D(At), 1, D, At + 1)
            Case ISO.CommandId.WriteMultipleBlocks : Return WriteBlocks(T, D(At), D(At + 1) + 1, D, At + 2)
            Case ISO.CommandId.LockBlock : T.Locked.Add(D(At))
            Case ISO.CommandId.WriteAFI, ISO.CommandId.WriteDSFID
                If T.Locked.Contains(If(Cmd = ISO.CommandId.WriteAFI, -1, -2)) Then Return New Byte() {ISO.IsoResponseFlagValue.ErrorFlag, ISO.ErrorId.BlockLocked}
                If Cmd = ISO.CommandId.WriteAFI Then T.AFI = D(At) Else T.DSFID = D(At)
            Case ISO.CommandId.LockAFI : T.Locked.Add(-1)
            Case ISO.CommandId.LockDSFID : T.Locked.Add(-2)
            Case ISO.CommandId.GetSystemInfo
                ' [flags][info flags][UID][DSFID][AFI][blocks-1][block size-1]
                Return New Byte() {ISO.IsoResponseFlagValue.Success, ISO.InfoFlag.DSFID Or ISO.InfoFlag.AFI Or ISO.InfoFlag.MemorySize}.Concat(UIDBytes(T)).Concat({T.DSFID, T.AFI, CByte(MEMORY_SIZE \ 4 - 1), 3}).ToArray()
            Case ISO.CommandId.GetMultipleBlockSecurityStatus
                Return Prefix(ISO.IsoResponseFlagValue.Success, Enumerable.Range(D(At), D(At + 1) + 1).Select(Function(B) CByte(If(T.Locked.Contains(B), 1, 0))))
            Case NXP_SET_EAS : T.EAS = True
            Case NXP_RESET_EAS : T.EAS = False
            Case NXP_EAS_ALARM : If Not T.EAS Then Return Nothing
            Case Else : Return New Byte() {ISO.IsoResponseFlagValue.ErrorFlag, ISO.ErrorId.CommandNotSupported}
        End Select
        Return New Byte() {ISO.IsoResponseFlagValue.Success}
    End Function

    Private Function ReadBlocks(ByVal T As Tag, ByVal First As Integer, ByVal Count As Integer) As Byte()
        If (First + Count) * 4 > MEMORY_SIZE Then Return New Byte() {ISO.IsoResponseFlagValue.ErrorFlag, ISO.ErrorId.BlockNotAvailable}
        ReadCount += 1UI
        Return Prefix(ISO.IsoResponseFlagValue.Success, T.Memory.Skip(First * 4).Take(Count * 4))
    End Function

    Private Function WriteBlocks(ByVal T As Tag, ByVal First As Integer, ByVal Count As Integer, ByVal D() As Byte, ByVal At As Integer) As Byte()
        If (First + Count) * 4 > MEMORY_SIZE Then Return New Byte() {ISO.IsoResponseFlagValue.ErrorFlag, ISO.ErrorId.BlockNotAvailable}
        If Enumerable.Range(First, Count).Any(Function(B) T.Locked.Contains(B)) Then Return New Byte() {ISO.IsoResponseFlagValue.ErrorFlag, ISO.ErrorId.BlockLocked}
        Array.Copy(D, At, T.Memory, First * 4, Count * 4)
        WriteCount += 1UI
        Return New Byte() {ISO.IsoResponseFlagValue.Success}
    End Function
#End Region

#Region "StxNG: L400"
    Private Function StxNGExchange(ByRef Held() As Byte) As Byte()
        Dim Frame As StxNGFrame = StxNGFrame.TryParse(Held)
        If Frame Is Nothing Then Return Nothing
        Dim Cmd As StxNGPayload = Frame.GetPayload()
        Dim Id As UShort = Cmd.PayloadId
        Dim Data() As Byte
        Try
            Data = L400Command(CType(Id, L4.CommandId), Cmd.Data)
        Catch ex As ReaderError
            Id = CUShort(ex.Id)
            Data = New Byte() {}
        Catch ex As Exception
            Id = L4.ErrorId.WrongNumberOfParameters
            Data = New Byte() {}
        End Try
        Return New StxNGFrame(0, New StxNGPayload(Id, Data)).GetFrameBytes()
    End Function

    ' Set and get commands that share a setting: set id, get id, bytes of key before the value.
    Private ReadOnly SetGetPairs(,) As Object = {
        {L4.CommandId.SERIAL_SET_CONFIG, L4.CommandId.SERIAL_GET_CONFIG, 0},
        {L4.CommandId.ETHERNET_SET_CONFIG, L4.CommandId.ETHERNET_GET_CONFIG, 0},
        {L4.CommandId.HEARTBEAT_SET_CONFIG, L4.CommandId.HEARTBEAT_GET_CONFIG, 0},
        {L4.CommandId.STXNG_SET_CONFIG, L4.CommandId.STXNG_GET_CONFIG, 0},
        {L4.CommandId.RTC_SET_CONFIG, L4.CommandId.RTC_GET_CONFIG, 0},
        {L4.CommandId.PWD_CHECK_SET_CONFIG, L4.CommandId.PWD_CHECK_GET_CONFIG, 0},
        {L4.CommandId.SYSTEM_SET_INFORMATION, L4.CommandId.SYSTEM_SET_INFORMATION, 0},
        {L4.CommandId.LCD_BACKLIGHT, L4.CommandId.LCD_BACKLIGHT, 0},
        {L4.CommandId.LCD_MODE, L4.CommandId.LCD_MODE, 0},
        {L4.CommandId.RF_SET_CONFIG, L4.CommandId.RF_GET_CONFIG, 1},
        {L4.CommandId.TAG_SET_PARAM, L4.CommandId.TAG_GET_PARAM, 3},
        {L4.CommandId.EVENT_SET_MASK, L4.CommandId.EVENT_GET_MASK, 1},
        {L4.CommandId.READ_SET_MODE_MASK, L4.CommandId.READ_GET_MODE_MASK, 1},
        {L4.CommandId.READ_SET_MODE_PARAM, L4.CommandId.READ_GET_MODE_PARAM, 4}}

    Private Function L400Command(ByVal Id As L4.CommandId, ByVal D() As Byte) As Byte()
        For i As Integer = 0 To SetGetPairs.GetLength(0) - 1
            If Id = SetGetPairs(i, 0) OrElse Id = SetGetPairs(i, 1) Then Return Setting(CType(SetGetPairs(i, 1), L4.CommandId).ToString(), D, SetGetPairs(i, 2))
        Next

        Dim Reply As New StxNGPayload()
        Select Case Id
            Case L4.CommandId.SYSTEM_GET_INFORMATION
                Reply.AppendData("SIM-HW")
                Reply.AppendData(New Byte() {1, 0})
                Reply.AppendData("SIM-FW")
                Reply.AppendData(New Byte() {1, 0, 0, 0})
                Reply.AppendData("ReaderSim")
                Reply.AppendData(Setting("SYSTEM_SET_INFORMATION", {}, 0))
                Reply.AppendData(CUInt((DateTime.Now - Started).TotalSeconds))
            Case L4.CommandId.SERIAL_GET_STATUS : Return Setting("SERIAL_GET_CONFIG", {}, 0).Concat(New Byte(15) {}).ToArray()
            Case L4.CommandId.USB_GET_STATUS : Reply.AppendData(False)
            Case L4.CommandId.ETHERNET_GET_STATUS : Return New Byte() {2, 0, 0, 0, 0, 1, 1}
            Case L4.CommandId.STXNG_GET_STATUS
                Reply.AppendData(CUShort(Port))
                Reply.AppendData(0US)
            Case L4.CommandId.LCD_DISPLAY_MESSAGE, L4.CommandId.RADIO_SAVE_CONFIG, L4.CommandId.RADIO_LOAD_CONFIG, L4.CommandId.RADIO_LOAD_FACTORY_CONFIG
            Case L4.CommandId.KEYPAD_READ : Reply.AppendData(CByte(0))
            Case L4.CommandId.PWD_CHECK_GET_STATUS : Reply.AppendData(LoggedIn)
            Case L4.CommandId.PWD_SET : Passwords(D(0)) = New StxNGPayload(0US, D).ParseString(1)
            Case L4.CommandId.PWD_LOGIN
                Dim Given As String = New StxNGPayload(0US, D).ParseString(0)
                If Not Passwords.ContainsValue(Given) Then Throw New ReaderError(L4.ErrorId.WrongPassword)
                LoggedIn = True
                Reply.AppendData(Passwords.Where(Function(Pwd) Pwd.Value = Given).Max(Function(Pwd) Pwd.Key))
            Case L4.CommandId.PWD_LOGOUT : LoggedIn = False
            Case L4.CommandId.SPEED_BENCH : Return Enumerable.Range(0, BitConverter.ToUInt16(D, 0)).Select(Function(i) CByte(i And &HFF)).ToArray()
            Case L4.CommandId.LOOP_BACK : Return D
            Case L4.CommandId.REBOOT
                RFOn = False
                Reading = False
            Case L4.CommandId.RADIO_GET_COUNT : Reply.AppendData(CByte(1))
            Case L4.CommandId.RADIO_GET_INFO
                Reply.AppendData("SIM-RADIO")
                Reply.AppendData(New Byte() {1, 0, 0, 0})
                Reply.AppendData("SIM-RADIO-FW")
                Reply.AppendData(New Byte() {1, 0})
                Reply.AppendData(CByte(1))
                Reply.AppendData(CByte(1))
            Case L4.CommandId.CHANNEL_GET_STATUS
                ' Status mask 10h: the read and write counters.
                Reply.AppendData(&H10US)
                Reply.AppendData(ReadCount)
                Reply.AppendData(WriteCount)
            Case L4.CommandId.RF_TURN_ON : RFOn = True
            Case L4.CommandId.RF_TURN_OFF : RFOn = False
            Case L4.CommandId.RF_IS_ON : Reply.AppendData(RFOn)
            Case L4.CommandId.MUX_CLEAR_PATTERNS : Patterns.Clear()
            Case L4.CommandId.MUX_GET_NUM_PATTERNS : Reply.AppendData(CByte(Patterns.Count))
            Case L4.CommandId.MUX_GET_PATTERN
                If D(1) >= Patterns.Count Then Throw New ReaderError(L4.ErrorId.CommandParameterOutOfRange)
                Return Patterns(D(1))
            Case L4.CommandId.MUX_ADD_PATTERN : Patterns.Add(D.Skip(1).ToArray())
            Case L4.CommandId.EVENT_GET_SUPPORTED_MASK
                Reply.AppendData(CUInt(L4.TagEventMask.TagNew))
                Reply.AppendData(False)
            Case L4.CommandId.EVENTS_POLL : Return EventsPoll()
            Case L4.CommandId.READ_GET_SUPPORTED_MODE_MASK : Reply.AppendData(CUShort(L4.ReadModeMask.Multiplexer))
            Case L4.CommandId.READ_START
                If Not RFOn Then Throw New ReaderError(L4.ErrorId.RFFieldIsOFF)
                Reading = True
                Field.ForEach(Sub(T) T.Reported = False)
            Case L4.CommandId.READ_STOP : Reading = False
            Case L4.CommandId.READ_IS_READING : Reply.AppendData(Reading)
            Case L4.CommandId.ISO15693_CMD_EXEC
                ' [00][write][ISO flags][ISO command][ISO data][reply length]
                IsoJob(D(3), D.Skip(4).Take(D.Length - 6).ToArray())
            Case L4.CommandId.ISO15693_WRITE_SINGLE_BLOCK
                ' [00][block][address mode][UID][4 bytes]
                IsoJob(ISO.CommandId.WriteSingleBlock, L400Uid(D, 2).Concat({D(1)}).Concat(D.Skip(L400DataAt(D, 2))).ToArray())
            Case L4.CommandId.ISO15693_WRITE_MULTIPLE_BLOCKS
                ' [00][first][count][address mode][UID][data]
                IsoJob(ISO.CommandId.WriteMultipleBlocks, L400Uid(D, 3).Concat({D(1), CByte(D(2) - 1)}).Concat(D.Skip(L400DataAt(D, 3))).ToArray())
            Case L4.CommandId.ISO15693_READ_MULTIPLE_BLOCKS
                ' [00][first][count][address mode][UID][False]
                IsoJob(ISO.CommandId.ReadMultipleBlocks, L400Uid(D, 3).Concat({D(1), CByte(D(2) - 1)}).ToArray())
            Case L4.CommandId.SLI_WRITE_EAS
                ' [00][state][address mode][UID as a UInt64]
                If Not RFOn Then Throw New ReaderError(L4.ErrorId.RFFieldIsOFF)
                If IsoExec(If(D(1) <> 0, NXP_SET_EAS, NXP_RESET_EAS), D.Skip(2).ToArray(), Field) Is Nothing Then Throw New ReaderError(L4.ErrorId.RadioSubsystemTimeout)
            Case Else : Throw New ReaderError(L4.ErrorId.UnknownCommand)
        End Select
        Return Reply.Data
    End Function

    ''' <summary>
    ''' The UID of an L400 ISO 15693 block command (given most significant byte first, as tag events
    ''' carry it) in air order, or none when the address mode byte at At is NoAddressing.
    ''' </summary>
    Private Function L400Uid(ByVal D() As Byte, ByVal At As Integer) As Byte()
        If D(At) = L4.AddressMode.NoAddressing Then Return New Byte() {}
        Return D.Skip(At + 1).Take(8).Reverse().ToArray()
    End Function

    Private Function L400DataAt(ByVal D() As Byte, ByVal At As Integer) As Integer
        Return If(D(At) = L4.AddressMode.NoAddressing, At + 1, At + 9)
    End Function

    ''' <summary>
    ''' An L400 ISO 15693 job: its answer waits for the next EVENTS_POLL as a TagRead event whose
    ''' TagInfo is the error type (0: the tag answered, 1: no tag answered) in the high byte and the
    ''' ISO error code in the low byte, and whose data is the tag's reply data (or its UID).
    ''' </summary>
    Private Sub IsoJob(ByVal Cmd As Byte, ByVal D() As Byte)
        If Not RFOn Then Throw New ReaderError(L4.ErrorId.RFFieldIsOFF)
        Dim Reply() As Byte = IsoExec(Cmd, D, Field)
        Dim T As Tag = If(Field.FirstOrDefault(), New Tag())
        If Reply Is Nothing Then
            Events.Enqueue(TagEvent(L4.TagEventType.TagRead, T, &H100US, New Byte() {}))
        ElseIf Reply(0) = ISO.IsoResponseFlagValue.ErrorFlag Then
            Events.Enqueue(TagEvent(L4.TagEventType.TagRead, T, Reply(1), New Byte() {}))
        Else
            Events.Enqueue(TagEvent(L4.TagEventType.TagRead, T, 0US, If(Reply.Length > 1, Reply.Skip(1).ToArray(), UIDBytes(T, True))))
        End If
    End Sub

    ''' <summary>
    ''' [buffer empty][count] and up to MAX_EVENTS_PER_POLL events: the ISO job answers, then, while
    ''' reading, a NewTagFound for each tag not reported since it arrived.
    ''' </summary>
    Private Function EventsPoll() As Byte()
        If Reading Then
            For Each T As Tag In Field.Where(Function(X) Not X.Reported)
                T.Reported = True
                Events.Enqueue(TagEvent(L4.TagEventType.NewTagFound, T, 0US, UIDBytes(T, True)))
            Next
        End If
        Dim Count As Integer = Math.Min(Events.Count, MAX_EVENTS_PER_POLL)
        Dim Reply As New StxNGPayload()
        Reply.AppendData(Events.Count = Count)
        Reply.AppendData(CUShort(Count))
        For i As Integer = 1 To Count
            Reply.AppendData(Events.Dequeue())
        Next
        Return Reply.Data
    End Function

    ''' <summary>
    ''' [event number][00][type][time stamp: 6 bytes of ms since 1980][channel][tag type][gain]
    ''' [signal][tag info][data length][data]
    ''' </summary>
    Private Function TagEvent(ByVal Type As L4.TagEventType, ByVal T As Tag, ByVal Info As UShort, ByVal Data() As Byte) As Byte()
        Dim E As New StxNGPayload()
        EventNum = (EventNum + 1) And &HFFFF
        E.AppendData(CUShort(EventNum))
        E.AppendData(CByte(0))
        E.AppendData(CByte(Type))
        E.AppendData(BitConverter.GetBytes(CULng((DateTime.Now - New DateTime(1980, 1, 1)).TotalMilliseconds)).Take(6).ToArray())
        E.AppendData(CByte(0))
        E.AppendData(CByte(T.Type))
        E.AppendData(CByte(0))
        E.AppendData(CByte(100))
        E.AppendData(Info)
        E.AppendData(CUShort(Data.Length))
        E.AppendData(Data)
        Return E.Data
    End Function
#End Region

End Module
