' Drives an S00x RFID reader across an StxE2 link: Connect opens the link and identifies the
' reader, and every later command builds an S002Command payload byte by byte, sends it through
' TxCmdRxRsp, checks the shape of the reply and decodes it into ByRef results. ISO15693 requests
' take one extra hop: they are packed into an ISOCmdExec reader command, and ISOCmdExec splits off
' their status byte. Shared state is the link in mStxE2, the reader identity in mReaderInfo that
' CheckReader consults before C210 and C240 commands, and mError, which failing paths write and
' the LastStatus properties read back. Connect must succeed first, because TxCmdRxRsp throws when
' the link is down.
#Region "Imports"
Imports System.IO.Ports
Imports RenleTro.Communications
Imports RenleTro.RFID.ISO15693
Imports RenleTro.Utility
#End Region

Namespace S002
''' <summary>
''' Each public command method returns Boolean success and reports the reason through
''' LastStatusCode, while bad arguments and a missing connection are thrown as exceptions instead of
''' returned.
''' </summary>
Public Class S002Comm

#Region "Members"
    ''' <summary>
    ''' The frame transport behind every command: Connect binds it, TxCmdRxRsp sends through it and
    ''' reads replies from it, and IsConnected checks its link state together with
    ''' mConnectionStatus.
    ''' </summary>
    Private mStxE2 As New StxE2
    ''' <summary>
    ''' Passed to RxResponse on every command in TxCmdRxRsp; when no reply frame can be built from
    ''' what arrives, the call fails with COMMPORTERROR.
    ''' </summary>
    Private CMD_RESPONSE_TIME_OUT As Integer = 1000 '1000 mSec    
    Private CMD_FRAME_TYPE As StxE2Frame.StxE2FrameType = StxE2Frame.StxE2FrameType.NOTADDRESSED
    ''' <summary>
    ''' Set only by Connect, from the result of UpdateReaderInfo, so a link that opens but whose
    ''' reader cannot be identified still reads as not connected through IsConnected.
    ''' </summary>
    Private mConnectionStatus As Boolean = False
    ''' <summary>
    ''' Filled by UpdateReaderInfo; CheckReader, FirmwareVersion and ReaderIdentification read it. A
    ''' failed version query leaves a fresh structure whose S00xType is already set while both
    ''' strings are Nothing.
    ''' </summary>
    Private mReaderInfo As ReaderID
    ''' <summary>
    ''' Sent as the C240 Password0 login by C240ClearAccessRights; nothing else in the class reads
    ''' it.
    ''' </summary>
    Private Password1 As ULong = &HAAAAAAAAAAAAAAAAUL
    ''' <summary>
    ''' Value that C240ClearAccessRights writes into block 0 page 1 once the login has succeeded.
    ''' </summary>
    Private Password2 As ULong = 0UL
    Private mBaudRate As Integer = DEFAULT_BAUD_RATE
    ''' <summary>
    ''' Last status code, drawn from several code spaces: library codes below are zero or negative,
    ''' reader error bytes copied from S002Response.ErrId fall in 0 to 255, ISOCmdExec stores the
    ''' raw ISO status byte, the ISO wrappers store the ISO response's ErrId, and
    ''' C240ClearAccessRights stores ErrorId values. The message lookup that fits depends on which
    ''' call ran last.
    ''' </summary>
    Private mError As Integer
#End Region

#Region "Constants"
    'S001 Readers
    Private Const S001_STANDARD As String = "LF"
    Private Const S001_R2 As String = "LF10149-S01R2"

    'S002 Readers    
    Private Const S002_READER As String = "LF10149"

    'S003 Readers
    Private Const S003_STANDARD As String = "LF11662"
    ''' <summary>
    ''' CheckReader compares these constants against the whole ReaderType string decoded from the
    ''' version reply, so a match needs the reader to return exactly these characters with nothing
    ''' appended.
    ''' </summary>
    Private Const S003_LIBRARY As String = "LF11501"
    Private Const S003_PRINTER As String = "LF11663"

    ''' <summary>
    ''' Default for the BaudRate parameter of the serial Connect overload.
    ''' </summary>
    Public Const DEFAULT_BAUD_RATE As Integer = 38400

    'Communication Error Codes
    Private Const SRADBUFFERSIZE As Integer = 256
    Private Const MAXTAGITBLOCKSIZE As Integer = 64
    Private Const MAXTAGITBLOCK As Integer = 4
    ''' <summary>
    ''' ErrorMsg turns these codes back into text. TxCmdRxRsp writes COMMSUCCESS, COMMPORTERROR and
    ''' COMMBUFFEREMPTY, and the C210 and C240 methods write COMMANDNOTSUPPORTED when CheckReader
    ''' refuses the tag type.
    ''' </summary>
    Private Const COMMSUCCESS As Integer = 0        'Command was successful
    Private Const COMMPORTERROR As Integer = -1     'Can not communicate with
    'the tag reader
    Private Const COMMBUFFEREMPTY As Integer = -2   'Received a empty buffer
    Private Const COMMFAILEDCRC As Integer = -3     'Failed CRC-16 check
    Private Const COMMINVBUFSIZE As Integer = -4    'Invalid Buffer Size
    Private Const COMMANDNOTSUPPORTED As Integer = -5 'Command not supported
    Private Const COMMINVPAR As Integer = -7        'Invalid parameter 
    Private Const COMMREADERERROR As Integer = -8   'Generak system error
#End Region

#Region "Reader ID"
    ''' <summary>
    ''' Reader identity as reported by the two queries in UpdateReaderInfo: S00xType comes from byte
    ''' 3 of the reader type reply, and Version and ReaderType come from the version reply.
    ''' </summary>
    Private Structure ReaderID
        Public S00xType As S00xReader
        Public ReaderType As String
        Public Version As String
    End Structure
#End Region

#Region " Common Commands"
#Region " Connecting/Disconnecting"
    ''' <summary>
    ''' Binds an already created byte stream to the StxE2 transport and then identifies the reader.
    ''' The Sub returns nothing, so success shows up only through IsConnected.
    ''' </summary>
    Public Sub Connect(ByVal ByteStreamObject As ByteStreamIO)

        'Assign Com Object and Connect        
        mStxE2.Connect(ByteStreamObject)

        If mStxE2.IsConnected Then
            ' Identification runs straight after the link opens. TxCmdRxRsp checks only
            ' mStxE2.IsConnected, so it can send here whatever mConnectionStatus currently holds.
            mConnectionStatus = UpdateReaderInfo()
        Else
            mConnectionStatus = False
        End If

    End Sub

    ''' <summary>
    ''' Serial variant that opens ComPort at BaudRate with no parity, 8 data bits and one stop bit,
    ''' then identifies the reader the same way as the stream overload.
    ''' </summary>
    Public Sub Connect(ByVal ComPort As String, Optional ByVal BaudRate As Integer = DEFAULT_BAUD_RATE)

        'Assign Com Object and Connect        
        mStxE2.ConnectSerial(ComPort, BaudRate, Parity.None, 8, StopBits.One)

        If mStxE2.IsConnected Then
            mConnectionStatus = UpdateReaderInfo()
        Else
            mConnectionStatus = False
        End If

    End Sub

    ''' <summary>
    ''' Turns the RF field off when the reader is fully connected, then closes the transport. The
    ''' method never reports failure.
    ''' </summary>
    Public Sub Disconnect()

        ' Errors from switching RF off are swallowed, so a reader that stopped answering does not
        ' keep the transport from being closed in the next block.
        Try
            If IsConnected Then
                TurnRFOff()
            End If
        Catch ex As Exception

        End Try

        ' Errors raised while closing the transport are swallowed too, so callers get no signal
        ' that the close failed.
        Try
            mStxE2.Disconnect()
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region " Get Reader Information"
    ''' <summary>
    ''' Asks the reader for its type and then its version, filling mReaderInfo from both replies. It
    ''' returns True only when both commands succeed and both replies have the expected shape; every
    ''' other path falls through with the initial False. Connect stores the result in
    ''' mConnectionStatus, so False here makes the reader count as not connected.
    ''' </summary>
    Public Function UpdateReaderInfo() As Boolean

        UpdateReaderInfo = False

        Dim Command As New S002Command(CommandId.GetReaderType)
        Dim Response As S002Response = Nothing

        If TxCmdRxRsp(Command, Response) Then

            ' The type reply must be a single data item longer than three bytes, because byte 3 is
            ' the only byte read; a 3-byte item is rejected.
            If ((Not Response.Data Is Nothing) AndAlso (Response.Data.Count = 1) AndAlso (Response.Data(0).Length > 3)) Then
                mReaderInfo = New ReaderID
                mReaderInfo.S00xType = CType(Response.Data(0)(3), S00xReader)


                ' Response is reused for the second command. TxCmdRxRsp sets it to Nothing before
                ' each send, so nothing from the type reply carries over.
                Command = New S002Command(CommandId.S00xGetVersion)

                If TxCmdRxRsp(Command, Response) Then

                    ' Needs at least 9 bytes: two version bytes plus the reader type text. For
                    ' example, the two version bytes followed by "LF10149" give exactly 9.
                    If ((Not Response.Data Is Nothing) AndAlso (Response.Data.Count = 1) AndAlso (Response.Data(0).Length >= 9)) Then
                        ' Bytes 0 and 1 become a dotted pair: reply bytes 2 and 10 give Version =
                        ' "2.10".
                        mReaderInfo.Version = String.Format("{0}.{1}", Response.Data(0)(0), Response.Data(0)(1))
                        ' Everything from byte 2 to the end is decoded as ASCII. Any trailing
                        ' bytes the reader sends become part of ReaderType and then stop the exact
                        ' comparisons in CheckReader from matching.
                        mReaderInfo.ReaderType = System.Text.ASCIIEncoding.ASCII.GetString(Response.Data(0), 2, Response.Data(0).Length - 2)
                        Return True
                    End If
                End If
            End If
        End If

    End Function

#End Region

#Region " Reader Reset"
    ''' <summary>
    ''' Sends the reset command with no data; the result only says whether TxCmdRxRsp accepted the
    ''' reader's acknowledgement.
    ''' </summary>
    Public Function ResetReader() As Boolean
        Dim Command As New S002Command(CommandId.ReaderReset)
        Dim Response As S002Response = Nothing

        Return TxCmdRxRsp(Command, Response)

    End Function

#End Region

#Region " Turn RF On/Off"
    ''' <summary>
    ''' Switches the RF field on. Without LowPowerMode the command carries no data; with it, the
    ''' single data byte &amp;H13 is attached.
    ''' </summary>
    Public Function TurnRFOn(ByVal LowPowerMode As Boolean) As Boolean
        Dim Command As New S002Command(CommandId.TurnRFOn)
        Dim Response As S002Response = Nothing

        If LowPowerMode Then
            Dim Data As New ByteWriter(False)
            Data.Write(CByte(&H13)) '0001 0011

            Command.SetData(Data.Data)
        End If

        Return TxCmdRxRsp(Command, Response)

    End Function

    ''' <summary>
    ''' Switches the RF field off; Disconnect calls this before closing the link.
    ''' </summary>
    Public Function TurnRFOff() As Boolean
        Dim Command As New S002Command(CommandId.TurnRFOff)
        Dim Response As S002Response = Nothing

        Return TxCmdRxRsp(Command, Response)

    End Function

#End Region

#Region " Scan For RF ID's"
    Public Function ScanRF(ByVal ScanChips As TagType, ByVal ReturnID As Boolean, ByVal ChangeReaderSetting As Boolean, ByRef RFTagType As TagType) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.ScanRF)
        Dim Response As S002Response = Nothing

        RFTagType = TagType.NoTag

        'bite count
        '1 byte for command and(is) scan chip type
        '1 byte for reader time out
        '1 byte for tag time out

        'bit 0 read chip else dont read chip
        'bit 1 sets the chip type.
        '0 = ISO15693
        '1 = TagIt
        'bit 2 send back information if set ZERO RX else get RX and compair 
        'information byte with data sent.
        'bit 3 ISO chip modulation 0 = 10% : !0% = 100& : tagit = 0

        Return Success
    End Function

    ''' <summary>
    ''' Sends the tag type as one data byte and reads back the type the reader reports. A reply with
    ''' no data item, or with more than one, leaves Success False even though the command itself was
    ''' acknowledged.
    ''' </summary>
    Public Function SetTagType(ByVal RFTagType As TagType) As Boolean
        Dim Success As Boolean = False
        Dim Command As New S002Command(CommandId.SetTagType)
        Dim Response As S002Response = Nothing

        ' mDetectedTagType is cleared before sending, so after a failed call it reads NoTag.
        mDetectedTagType = TagType.NoTag

        Dim Data As New ByteWriter(False)
        Data.Write(CType(RFTagType, Byte))
        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, Response) Then

            If Not Response.IsError Then

                If ((Not Response.Data Is Nothing) AndAlso (Response.Data.Count = 1)) Then

                    ' An empty data item still counts as success, with mDetectedTagType left at
                    ' NoTag.
                    If (Response.Data(0).Length = 0) Then
                        Success = True
                    ElseIf Response.Data(0).Length > 0 Then
                        ' Only the first byte is interpreted; a longer reply is accepted and its
                        ' remaining bytes are ignored.
                        mDetectedTagType = CType(Response.Data(0)(0), TagType)
                        Success = True
                    End If

                Else

                End If
            Else
                mError = CType(Response.ErrId, Byte)

            End If
        End If


        Return Success
    End Function

    ''' <summary>
    ''' mDetectedTagType is written by SetTagType and read by CheckTagPresent.
    ''' </summary>
    Private mDetectedTagType As TagType

    ''' <summary>
    ''' Probes with TagType.CAuto through SetTagType and returns the type SetTagType stored, or
    ''' NoTag when the exchange fails.
    ''' </summary>
    Public Function CheckTagPresent() As TagType
        If SetTagType(TagType.CAuto) Then
            Return mDetectedTagType
        Else
            Return TagType.NoTag
        End If

    End Function
#End Region

#Region "I/O Signals"
    ''' <summary>
    ''' Reads the I/O state. The reply must be exactly one 4-byte data item, which S00xIO.TryParse
    ''' decodes; on any other shape IOStatus stays Nothing and the result is False.
    ''' </summary>
    Public Function GetIO(ByRef IOStatus As S00xIO) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.IO)
        Dim Response As S002Response = Nothing

        IOStatus = Nothing

        If TxCmdRxRsp(Command, Response) Then

            If Not ((Response.Data Is Nothing) OrElse (Response.Data.Count <> 1) OrElse (Response.Data(0).Length <> 4)) Then

                IOStatus = S00xIO.TryParse(Response.Data(0))
                Success = True

                '0x00 - both inputs are low 
                '0xFF - both inputs are high
                'Logic OR of 
                '0x01 - Pin #1 is high
                '0x02 - Pin #2 is high

                'bit 4 -bit 0  - inputs 
                'bit 7 -bit 5  - outputs 

            End If

        End If


        Return Success
    End Function


    ''' <summary>
    ''' Writes the I/O configuration as two data bytes: a signal detection selector, then a bit mask
    ''' built from the VIO and DIO flags. Nothing is sent when IOSetting is Nothing.
    ''' </summary>
    Public Function SetIO(ByVal IOSetting As S00xIO) As Boolean

        Dim Success As Boolean = False

        'Pin1 read 0x00
        'Pin2 read 0x01
        'Pin3(Pin0 send) write 0x00 set high, 0x02 set low
        'Pin4(pin1 send) write 0x04 set high, 0x06 set low

        Dim Command As New S002Command(CommandId.IO)
        Dim Response As S002Response = Nothing

        If (IOSetting Is Nothing) Then
            Return False
        End If

        'bit 6 -bit 5  - signal detection 

        Dim Data As New ByteWriter(False)

        ' The first data byte is &H2 when SignalDetectionPin is set and &H0 otherwise.
        If (IOSetting.SignalDetectionPin) Then
            Data.Write(CByte(&H2)) '0000 0010
        Else
            Data.Write(CByte(&H0)) '0000 0000
        End If


        ' Each flag adds its own distinct bit, so the sum equals a bitwise OR. For example, VIO1,
        ' VIO3 and DIO2 give 1 + 4 + &H20 = &H25.
        Dim Result As Integer = 0

        'bit 3 -bit 0  - outputs 
        'bit 7 -bit 4  - inputs 

        If (IOSetting.VIO1) Then
            Result += &H1
        End If

        If (IOSetting.VIO2) Then
            Result += &H2
        End If

        If (IOSetting.VIO3) Then
            Result += &H4
        End If

        If (IOSetting.VIO4) Then
            Result += &H8
        End If

        If (IOSetting.DIO1) Then
            Result += &H10
        End If

        If (IOSetting.DIO2) Then
            Result += &H20
        End If

        If (IOSetting.DIO3) Then
            Result += &H40
        End If

        If (IOSetting.DIO4) Then
            Result += &H80
        End If

        ' The eight flags together add up to exactly &HFF, so Result never exceeds one byte and
        ' the CByte narrowing cannot overflow.
        Data.Write(CByte(Result))

        Command.SetData(Data.Data)

        Success = TxCmdRxRsp(Command, Response)

        Return Success

    End Function
#End Region


#Region "Standalone Mode"
    ''' <summary>
    ''' Sends one parameter selector byte followed by the raw Setting bytes unchanged. The caller
    ''' must supply the length and layout that the reader expects for that parameter.
    ''' </summary>
    Public Function SetStandaloneMode(ByVal Parameter As StandaloneModeParameter, ByVal Setting() As Byte) As Boolean
        Dim Command As New S002Command(CommandId.StandaloneMode)
        Dim Response As S002Response = Nothing

        Dim Data As New ByteWriter
        Data.Write(CByte(Parameter))
        Data.Write(Setting)

        Command.SetData(Data.Data)

        Return TxCmdRxRsp(Command, Response)

    End Function

    ''' <summary>
    ''' Sends only the parameter selector and returns the single data item of the reply as Setting.
    ''' Setting is left as passed unless the reply holds exactly one item.
    ''' </summary>
    Public Function GetStandaloneModeSetting(ByVal Parameter As StandaloneModeParameter, ByRef Setting() As Byte) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.StandaloneMode)
        Dim Response As S002Response = Nothing

        Dim Data As New ByteWriter
        Data.Write(CByte(Parameter))

        Command.SetData(Data.Data)

        If (TxCmdRxRsp(Command, Response)) Then

            If Response.Data.Count = 1 Then
                Setting = ArrayEx.Clone(Response.Data(0))
                Success = True
            End If

        End If

        Return Success
    End Function
#End Region

#End Region


#Region " C210 PINCode"
    ''' <summary>
    ''' Reads a C210 tag serial number into TagId. CheckReader is asked first and refuses C210 only
    ''' on the S003_PRINTER model; then the one-byte parameter is sent, and exactly one 8-byte reply
    ''' item is expected.
    ''' </summary>
    Public Function C210ReadTagId(ByRef TagId As ULong) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.C210ReadTagId)
        Dim Response As S002Response = Nothing


        If Not CheckReader(TagType.C210) Then
            mError = COMMANDNOTSUPPORTED
            Return False
        End If

        ' TagId is cleared only after the reader check, so on the COMMANDNOTSUPPORTED path it
        ' keeps the caller's value.
        TagId = 0


        Dim Data As New ByteWriter(False)
        Data.Write(CByte(&H0))
        Command.SetData(Data.Data)


        'Parameter 0x00: only Serial Number
        'Parameter 0x01: Company Code and Serial Number

        If (TxCmdRxRsp(Command, Response)) Then

            If Not ((Response.Data Is Nothing) OrElse (Response.Data.Count <> 1) OrElse (Response.Data(0).Length <> 8)) Then

                ' BitConverter uses the machine's byte order, which is little-endian on the usual
                ' .NET platforms, so reply byte 0 becomes the least significant byte.
                TagId = BitConverter.ToUInt64(Response.Data(0), 0)
                Success = True

            End If

        End If

        Return Success

    End Function
#End Region

#Region " C240 Tag-it"
    ''' <summary>
    ''' Reads the C240 tag ID with the two-byte parameter &amp;H00 then &amp;H01. Unlike
    ''' C210ReadTagId it never clears TagId, so after any failure TagId still holds what the caller
    ''' passed in.
    ''' </summary>
    Public Function C240ReadTagId(ByRef TagId As ULong) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.C240ReadTagId)
        Dim Response As S002Response = Nothing

        If Not CheckReader(TagType.C240) Then
            mError = COMMANDNOTSUPPORTED
            Return False
        End If

        Dim Data As New ByteWriter(False)
        Data.Write(CByte(&H0))
        Data.Write(CByte(&H1))
        Command.SetData(Data.Data)

        'Parameter 0x00: only Serial Number
        'Parameter 0x01: Company Code and Serial Number

        If (TxCmdRxRsp(Command, Response)) Then

            If Not ((Response.Data Is Nothing) OrElse (Response.Data.Count <> 1) OrElse (Response.Data(0).Length <> 8)) Then

                Dim Reader As New ByteReader(Response.Data(0))
                ' Decoding is left to ByteReader, whereas C210ReadTagId uses BitConverter; the two
                ' methods give the same number for the same bytes only if ByteReader reads in
                ' machine byte order.
                TagId = Reader.ReadUInt64

                Success = True

            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Reads a whole C240 block of four 8-byte pages as four ULongs. Block 0 is refused here; its
    ''' pages are read with C240ReadBlockPage instead.
    ''' </summary>
    Public Function C240ReadBlock(ByVal Block As Byte, ByRef BlockData() As ULong) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.C240ReadBlock)
        Dim Response As S002Response = Nothing

        If Not CheckReader(TagType.C240) Then
            mError = COMMANDNOTSUPPORTED
            Return False
        End If

        If ((Block < 1) OrElse (Block > 7)) Then
            Throw New ArgumentException("Invalid Block", "Block")
        End If


        BlockData = Nothing

        Dim Data As New ByteWriter(False)
        ' The address byte holds the block number in the high nibble and start page 0 in the low
        ' nibble, and the second byte asks for 4 pages. Block 3 sends &H30 then &H04.
        Data.Write(CByte((Block << 4) + &H0))
        Data.Write(CByte(&H4))
        Command.SetData(Data.Data)

        If (TxCmdRxRsp(Command, Response)) Then

            ' Four pages of 8 bytes each make the required 32-byte reply; any other length leaves
            ' BlockData Nothing.
            If Not ((Response.Data Is Nothing) OrElse (Response.Data.Count <> 1) OrElse (Response.Data(0).Length <> 32)) Then
                Dim Reader As ByteReader

                Reader = New ByteReader(Response.Data(0))

                BlockData = Reader.ReadUInt64Array(4)

                Success = True

            End If

        End If

        Return Success

    End Function

#Region "Lower Level Read Tag No"
    ''' <summary>
    ''' Reads one 8-byte page of a C240 block. Block 0 accepts only pages 0 and 1, and other blocks
    ''' accept pages 0 to 3; violations throw ArgumentException before anything is sent.
    ''' </summary>
    Public Function C240ReadBlockPage(ByVal Block As Byte, ByVal Page As Byte, ByRef BlockData As ULong) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.C240ReadBlock)
        Dim Response As S002Response = Nothing

        If Not CheckReader(TagType.C240) Then
            mError = COMMANDNOTSUPPORTED
            Return False
        End If

        If ((Block < 0) Or (Block > 7)) Then
            Throw New ArgumentException("Invalid Block", "Block")
        End If

        ' The block 0 test runs before the general page range test, so Block 0 with Page 2 reports
        ' the block 0 message rather than the page message.
        If ((Block = 0) And ((Page = 2) Or (Page = 3))) Then
            Throw New ArgumentException("Invalid Page for Block 0")
        End If


        If ((Page < 0) Or (Page > 3)) Then
            Throw New ArgumentException("Invalid Page", "Page")
        End If


        BlockData = 0

        Dim Data As New ByteWriter(False)
        ' Block goes in the high nibble and page in the low nibble, followed by a count of 1.
        ' Block 5, Page 2 sends &H52 then &H01.
        Data.Write(CByte((Block << 4) + Page))
        Data.Write(CByte(&H1))
        Command.SetData(Data.Data)

        If (TxCmdRxRsp(Command, Response)) Then

            If Not ((Response.Data Is Nothing) OrElse (Response.Data.Count <> 1) OrElse (Response.Data(0).Length <> 8)) Then
                Dim Reader As ByteReader

                Reader = New ByteReader(Response.Data(0))

                BlockData = Reader.ReadUInt64

                Success = True

            End If

        End If

        Return Success

    End Function

#End Region

    ''' <summary>
    ''' Writes one 8-byte page. Block 0 is writable only at page 1, which is the page
    ''' C240ReadProtection and C240WriteProtection use.
    ''' </summary>
    Public Function C240WriteBlockPage(ByVal Block As Byte, ByVal Page As Byte, ByVal BlockData As ULong) As Boolean

        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.C240WriteBlock)
        Dim Response As S002Response = Nothing

        If Not CheckReader(TagType.C240) Then
            mError = COMMANDNOTSUPPORTED
            Return False
        End If

        If ((Block < 0) Or (Block > 7)) Then
            Throw New ArgumentException("Invalid Block", "Block")
        End If

        If ((Block = 0) And (Page <> 1)) Then
            Throw New ArgumentException("Invalid Page for Block 0")
        End If

        If ((Page < 0) Or (Page > 3)) Then
            Throw New ArgumentException("Invalid Page", "Page")
        End If

        Dim Data As New ByteWriter(False)
        ' Adding &H8 sets bit 3 of the address byte, a bit the read address in C240ReadBlockPage
        ' never sets because its page part is at most 3. Block 2, Page 1 gives &H20 + &H8 + 1 =
        ' &H29, followed by the 8 bytes of BlockData.
        Data.Write(CByte((Block << 4) + &H8 + Page))
        Data.Write(BlockData)
        Command.SetData(Data.Data)

        Success = TxCmdRxRsp(Command, Response)

        Return Success

    End Function


    ''' <summary>
    ''' Presents a password to the tag. Only Password0 and Password1 are accepted; the selector byte
    ''' sent is the enum value plus &amp;H8, followed by the 8 password bytes.
    ''' </summary>
    Public Function C240CheckPassword(ByVal PasswordToCheck As C240Password, ByVal [Password] As ULong) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.C240EnterPassword)
        Dim Response As S002Response = Nothing

        If Not CheckReader(TagType.C240) Then
            mError = COMMANDNOTSUPPORTED
            Return False
        End If

        If ((PasswordToCheck <> C240Password.Password0) AndAlso (PasswordToCheck <> C240Password.Password1)) Then
            Throw New ArgumentException("Invalid C240 Password", "PasswordToCheck")
        End If


        Dim Data As New ByteWriter(False)
        Data.Write(CByte(PasswordToCheck + &H8))
        Data.Write([Password])
        Command.SetData(Data.Data)

        If (TxCmdRxRsp(Command, Response)) Then

            'Password good No error. Bad Password Error 250
            Success = Not Response.IsError

        End If

        Return Success

    End Function


    ''' <summary>
    ''' Logs in with Password1 as Password0 and, on success, writes Password2 into block 0 page 1.
    ''' Either failure replaces the code the inner call left in mError with an ErrorId value, so
    ''' LastStatusCode shows which of the two steps failed.
    ''' </summary>
    Public Function C240ClearAccessRights() As Boolean

        Dim Success As Boolean = False

        'Login with the passwords
        Success = C240CheckPassword(C240Password.Password0, Password1)

        If Success Then
            ' The write runs only after the login succeeded. It goes through C240WriteBlockPage,
            ' so it passes the same reader check and address rules as any other page write.
            Success = C240WriteBlockPage(&H0, &H1, Password2)

            If Not Success Then
                mError = ErrorId.CLEAR_ACCESS_RIGHT  'C240ClearAccessRights Write to Block 0 Page 1 Failed
            End If

        Else
            mError = ErrorId.NO_ACCESS_RIGHT 'C240ClearAccessRights Login Failed
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Protection lives in block 0 page 1; this reader and the writer below are thin wrappers over
    ''' the page read and write with those fixed coordinates.
    ''' </summary>
    Public Function C240ReadProtection(ByRef Protection As ULong) As Boolean
        Return C240ReadBlockPage(&H0, &H1, Protection)
    End Function

    Public Function C240WriteProtection(ByVal Protection As ULong) As Boolean
        Return C240WriteBlockPage(&H0, &H1, Protection)
    End Function
#End Region

#Region " ISO15693"
#Region " ISO Alike Writing Request Timings"
    ''' <summary>
    ''' Reads the two timing bytes used for alike writing requests. The reply must be exactly one
    ''' 2-byte item; otherwise both ByRef values are left as passed and the result is False.
    ''' </summary>
    Public Function ISOGetAlikeWritingRequestTimings(ByRef OptionFlagRequestTiming As Byte, ByRef RepetitionShiftTiming As Byte) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.ISOAlikeWritingTiming)
        Dim Response As S002Response = Nothing

        If TxCmdRxRsp(Command, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Byte)
            ElseIf ((Response.Data.Count = 1) AndAlso (Response.Data(0).Length = 2)) Then
                OptionFlagRequestTiming = Response.Data(0)(0)
                RepetitionShiftTiming = Response.Data(0)(1)
                Success = True

            End If
        End If

        Return Success
    End Function

    ''' <summary>
    ''' Stores the two timing bytes on the reader. OptionFlagRequestTiming is limited to 0 through
    ''' &amp;H3F (63), and larger values throw before anything is sent.
    ''' </summary>
    Public Function ISOSetAlikeWritingRequestTimings(ByVal OptionFlagRequestTiming As Byte, ByVal RepetitionShiftTiming As Byte) As Boolean
        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.ISOAlikeWritingTiming)
        Dim Response As S002Response = Nothing

        If OptionFlagRequestTiming > &H3F Then
            Throw New ArgumentOutOfRangeException("OptionFlagRequestTiming", OptionFlagRequestTiming, "Can Not Exceed 0x3F")
        End If

        Dim Data As New ByteWriter(False)
        Data.Write(OptionFlagRequestTiming)
        Data.Write(RepetitionShiftTiming)
        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Byte)
            Else
                Success = True
            End If
        End If

        Return Success
    End Function

#End Region

#Region " Execute ISO15693 Command"

    ''' <summary>
    ''' Wraps one ISO15693 request in an ISOCmdExec reader command. The reply's first byte is an ISO
    ''' status: on NoError the rest is parsed into Response and the result is True; otherwise the
    ''' status byte goes to mError for LastISOCMDStatusMessage. Response is left untouched on every
    ''' failure path.
    ''' </summary>
    Public Function ISOCmdExec(ByVal RequestType As S002ISO15693RequestType, ByVal ISOCmd As ISO15693Command, ByRef Response As ISO15693Response) As Boolean

        Dim Success As Boolean = False

        Dim Command As New S002Command(CommandId.ISOCmdExec)
        Dim SRADResponse As S002Response = Nothing

        Dim Data As New ByteWriter(False)
        ' Payload order is the request type byte, the ISO flags byte, the ISO command id, then the
        ' ISO command data.
        Data.Write(CType(RequestType, Byte))
        Data.Write(CType(ISOCmd.Flags, Byte))
        Data.Write(ISOCmd.CmdId)
        Data.Write(ISOCmd.Data)

        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, SRADResponse) Then

            If ((Not SRADResponse.Data Is Nothing) AndAlso (SRADResponse.Data.Count = 1)) Then

                ' The status is compared as a whole byte here, whereas ISOInventory tests only the
                ' low nibble of each per-tag status.
                If SRADResponse.Data(0)(0) = S002ISO15693Errors.NoError Then
                    ' TryParse gets the item from offset 1, skipping the status byte, so a 5-byte
                    ' item yields 4 bytes of ISO response.
                    Response = ISO15693Response.TryParse(SRADResponse.Data(0), 1, SRADResponse.Data(0).Length - 1)
                    Success = True
                Else
                    mError = SRADResponse.Data(0)(0)
                End If

            Else
                ' No reply item, or more than one: there is no single ISO response.
                Success = False
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Convenience overload that returns only UIDs. It returns True only when at least one tag was
    ''' decoded; with no tags TagList is never assigned, so the caller's variable keeps its previous
    ''' list.
    ''' </summary>
    Public Function ISOInventory(ByRef TagList As List(Of ULong)) As Boolean
        Dim ISOTagList As List(Of TagInfo)
        Dim TagInfo As TagInfo
        Dim Success As Boolean

        Success = False

        ISOTagList = Nothing

        If ISOInventory(ISOTagList) Then

            If ((Not ISOTagList Is Nothing) AndAlso (ISOTagList.Count > 0)) Then
                TagList = New List(Of ULong)

                For Each TagInfo In ISOTagList
                    TagList.Add(TagInfo.UID)
                Next

                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Runs an ISO inventory and collects one TagInfo for each reply item whose status is good.
    ''' TagList is replaced with a new empty list before sending, so even on failure the caller gets
    ''' an empty list rather than Nothing.
    ''' </summary>
    Public Function ISOInventory(ByRef TagList As List(Of TagInfo)) As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Success As Boolean

        Success = False

        ' Inventory is sent with TenSlots and HighDataRate, and without AddressMode.
        ISOCmd = New ISO15693Command(RequestFlags.TenSlots Or RequestFlags.HighDataRate, ISO15693.CommandId.Inventory)
        TagList = New List(Of TagInfo)

        Dim Data As New ByteWriter(True)
        ' A single zero byte forms the ISO data; the reader-level request type, flags and command
        ' id are added around it below.
        Data.Write(CByte(0)) 'AFI
        ISOCmd.SetData(Data.Data)


        Dim Command As New S002Command(CommandId.ISOCmdExec)
        Dim SRADResponse As S002Response = Nothing

        Data = New ByteWriter(False)
        ' Same payload layout as ISOCmdExec, built inline because the inventory reply may contain
        ' several items while ISOCmdExec accepts exactly one.
        Data.Write(CType(S002ISO15693RequestType.UseSavedAirProtocol, Byte))
        Data.Write(CType(ISOCmd.Flags, Byte))
        Data.Write(ISOCmd.CmdId)
        Data.Write(ISOCmd.Data)

        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, SRADResponse) Then

            If ((Not SRADResponse.Data Is Nothing) AndAlso (SRADResponse.Data.Count > 0)) Then

                'Each item:
                '(1 byte) Status
                '(1 byte) Information Flags
                '(1 byte) DSFID
                '(8 bytes) Tag UID

                For Each Item() As Byte In SRADResponse.Data

                    ' Only the low nibble of the status byte is tested. Items with any other
                    ' status are skipped silently, and Success still becomes True.
                    If (Item(0) And &HF) = S002ISO15693Errors.NoError Then

                        Dim ISOTagInfo As New TagInfo()

                        ISOTagInfo.InformationFlag = CType(Item(1), InfoFlag)
                        ISOTagInfo.DSFID = Item(2)
                        ' The UID is read from bytes 3 to 10 of the item in machine byte order; an
                        ' item shorter than 11 bytes makes BitConverter throw out of this method.
                        ISOTagInfo.UID = BitConverter.ToUInt64(Item, 3)
                        TagList.Add(ISOTagInfo)

                    End If

                Next

                ' True means a reply with at least one item arrived, not that a tag was decoded,
                ' so callers must check TagList.Count.
                Success = True

            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Asks for system information in non-addressed mode and parses it with TagInfo.TryParse.
    ''' ISO-level errors go to mError, and when the exchange fails ISOTagInfo is left unchanged.
    ''' </summary>
    Public Function ISOGetSystemInfo(ByRef ISOTagInfo As TagInfo) As Boolean
        Dim Success As Boolean = False

        Dim ISOCmd As New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.GetSystemInfo)
        Dim Response As ISO15693Response = Nothing

        If ISOCmdExec(S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                ISOTagInfo = TagInfo.TryParse(Response)
                Success = True
            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Addressed form: the UID goes before the block range, and AddressMode is set. NumberOfBlocks
    ''' 0 throws, and the range must stay within 255.
    ''' </summary>
    Function ISOGetMultipleBlockSecurityStatus(ByVal UID As ULong, ByVal FirstBlockNumber As Byte, ByVal NumberOfBlocks As Byte, ByRef BlockStatus() As Byte) As Boolean

        Dim Success As Boolean = False

        Dim ISOCmd As New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.GetMultipleBlockSecurityStatus)
        Dim Response As ISO15693Response = Nothing
        Dim Data As ByteWriter

        If (NumberOfBlocks = 0) Then
            Throw New ArgumentException("Invalid Number of Blocks", "NumberOfBlocks")
        End If

        If ((FirstBlockNumber + NumberOfBlocks) > 255) Then
            Throw New ArgumentException("Invalid Combination of First Block and Number of Blocks", "FirstBlock, NumberOfBlocks")
        End If

        BlockStatus = Nothing

        Data = New ByteWriter(True)
        Data.Write(UID)
        Data.Write(FirstBlockNumber)
        ' ISO15693 encodes the block count minus one, so NumberOfBlocks 1 is sent as 0; the zero
        ' check above keeps this conversion in range.
        Data.Write(CType(NumberOfBlocks - 1, Byte))
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            ElseIf Response.Data.Length = (NumberOfBlocks + 6) Then
                ReDim BlockStatus(NumberOfBlocks - 1)
                Array.Copy(Response.Data, 6, BlockStatus, 0, NumberOfBlocks)
                Success = True
            End If
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Non-addressed form of the security status query, with the same checks and reply handling but
    ''' no UID or AddressMode.
    ''' </summary>
    Function ISOGetMultipleBlockSecurityStatus(ByVal FirstBlockNumber As Byte, ByVal NumberOfBlocks As Byte, ByRef BlockStatus() As Byte) As Boolean

        Dim Success As Boolean = False

        Dim ISOCmd As New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.GetMultipleBlockSecurityStatus)
        Dim Response As ISO15693Response = Nothing
        Dim Data As ByteWriter

        If (NumberOfBlocks = 0) Then
            Throw New ArgumentException("Invalid Number of Blocks", "NumberOfBlocks")
        End If

        If ((FirstBlockNumber + NumberOfBlocks) > 255) Then
            Throw New ArgumentException("Invalid Combination of First Block and Number of Blocks", "FirstBlock, NumberOfBlocks")
        End If

        BlockStatus = Nothing

        Data = New ByteWriter(True)
        Data.Write(FirstBlockNumber)
        Data.Write(CType(NumberOfBlocks - 1, Byte))
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            ElseIf Response.Data.Length = (NumberOfBlocks + 6) Then
                ReDim BlockStatus(NumberOfBlocks - 1)
                Array.Copy(Response.Data, 6, BlockStatus, 0, NumberOfBlocks)
                Success = True
            End If
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Locks one block on the tag with the given UID; WriteOptionFlag adds SetWriteOptionFlag to
    ''' the ISO flags.
    ''' </summary>
    Public Function ISOLockBlock(ByVal UID As ULong, ByVal BlockNumber As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean = False

        Dim ISOCmd As New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.LockBlock)
        Dim Response As ISO15693Response = Nothing
        Dim Data As ByteWriter

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(UID)
        Data.Write(BlockNumber)
        ISOCmd.SetData(Data.Data)

        ' Write-type ISO commands here combine AlikeWritingRequest with UseSavedAirProtocol, while
        ' the reads in this class use UseSavedAirProtocol alone.
        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Non-addressed lock of one block; otherwise the same as the UID form.
    ''' </summary>
    Public Function ISOLockBlock(ByVal BlockNumber As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean = False

        Dim ISOCmd As New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.LockBlock)
        Dim Response As ISO15693Response = Nothing
        Dim Data As ByteWriter

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(BlockNumber)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Reads one block from the tag with the given UID. BlockSize is never sent to the tag; it only
    ''' sets the exact reply length expected, so a wrong size makes a good read return False with
    ''' BlockData Nothing.
    ''' </summary>
    Public Function ISOReadSingleBlock(ByVal UID As ULong, ByVal BlockNumber As Byte, ByRef BlockData() As Byte, ByVal BlockSize As Byte) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Response As ISO15693Response
        Dim Data As ByteWriter

        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.ReadSingleBlock)
        Response = Nothing

        BlockData = Nothing

        Data = New ByteWriter(True)
        Data.Write(UID)
        Data.Write(BlockNumber)
        ISOCmd.SetData(Data.Data)


        If ISOCmdExec(S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            ElseIf ((Not Response.Data Is Nothing) AndAlso (Response.Data.Length = BlockSize)) Then

                ' VB array bounds are inclusive, so BlockSize - 1 gives BlockSize elements:
                ' BlockSize 4 gives indexes 0 to 3.
                ReDim BlockData(BlockSize - 1)
                Array.Copy(Response.Data, 0, BlockData, 0, BlockSize)
                Success = True

            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Non-addressed single-block read with the same exact-length rule.
    ''' </summary>
    Public Function ISOReadSingleBlock(ByVal BlockNumber As Byte, ByRef BlockData() As Byte, ByVal BlockSize As Byte) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Response As ISO15693Response
        Dim Data As ByteWriter

        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.ReadSingleBlock)
        Response = Nothing

        BlockData = Nothing

        Data = New ByteWriter(True)
        Data.Write(BlockNumber)
        ISOCmd.SetData(Data.Data)


        If ISOCmdExec(S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            ElseIf ((Not Response.Data Is Nothing) AndAlso (Response.Data.Length = BlockSize)) Then

                ReDim BlockData(BlockSize - 1)
                Array.Copy(Response.Data, 0, BlockData, 0, BlockSize)
                Success = True

            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' The public entry points differ only in WithUID. The UID 0 passed here is never written,
    ''' because WithUID is False.
    ''' </summary>
    Public Function ISOReadMultipleBlocks(ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByRef BlockData() As Byte, ByVal BlockSize As Byte) As Boolean
        Return ISOReadMultipleBlocks(0UL, FirstBlock, NumBlocks, BlockData, BlockSize, False)
    End Function

    Public Function ISOReadMultipleBlocks(ByVal UID As ULong, ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByRef BlockData() As Byte, ByVal BlockSize As Byte) As Boolean
        Return ISOReadMultipleBlocks(UID, FirstBlock, NumBlocks, BlockData, BlockSize, True)
    End Function

    ''' <summary>
    ''' Reads NumBlocks consecutive blocks in one ISO request and returns them concatenated.
    ''' BlockSize sets both the limit on NumBlocks and the exact reply length expected.
    ''' </summary>
    Private Function ISOReadMultipleBlocks(ByVal UID As ULong, ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByRef BlockData() As Byte, ByVal BlockSize As Byte, ByVal WithUID As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response
        Dim MaxNumBlocks As Integer

        Const BUFFERSIZE As Integer = 32

        'Set default values
        Success = False

        ' Integer division of a 32-byte buffer, minus one: BlockSize 4 gives 32 \ 4 - 1 = 7
        ' blocks, and BlockSize 8 gives 3. BlockSize 0 throws DivideByZeroException here.
        MaxNumBlocks = (BUFFERSIZE \ BlockSize) - 1

        'Build Read Multiple Blocks Command
        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.ReadMultipleBlocks)
        Response = Nothing

        ' Checked before anything is sent: 8 blocks of 4 bytes throw ArgumentOutOfRangeException.
        If NumBlocks > MaxNumBlocks Then
            Throw New ArgumentOutOfRangeException("NumBlocks", NumBlocks, "Can Not Exceed: " & MaxNumBlocks & " For this BlockSize")
        End If

        BlockData = Nothing

        Data = New ByteWriter(True)

        If WithUID Then
            Data.Write(UID)
            ' The UID is written ahead of the block numbers, the same addressed layout the other
            ' UID overloads use.
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.AddressMode
        End If

        Data.Write(FirstBlock)
        Data.Write(CType(NumBlocks - 1, Byte))
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            ElseIf ((Not Response.Data Is Nothing) AndAlso (Response.Data.Length = (NumBlocks * BlockSize))) Then
                ' The reply must be exactly NumBlocks * BlockSize bytes long: 7 blocks of 4 bytes
                ' need 28.
                ReDim BlockData(NumBlocks * BlockSize - 1)
                Array.Copy(Response.Data, 0, BlockData, 0, (NumBlocks * BlockSize))
                Success = True
            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Writes one block, addressed by UID. BlockData is cut or zero-padded to BlockSize before
    ''' sending, so the caller's array length need not match.
    ''' </summary>
    Public Function ISOWriteSingleBlock(ByVal UID As ULong, ByVal BlockNumber As Byte, ByVal BlockData() As Byte, ByVal BlockSize As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean

        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        'Build Write Single Block Command
        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.WriteSingleBlock)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        'Verify length of data
        ReDim Preserve BlockData(BlockSize - 1)
        ' BlockData is ByVal, and the ReDim Preserve just above made a new array, so the caller's
        ' array is unchanged. A 3-byte array with BlockSize 4 is sent with a trailing zero byte.
        Data = New ByteWriter(True)
        Data.Write(UID)
        Data.Write(BlockNumber)
        Data.Write(BlockData)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then
            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Non-addressed single-block write, with the same padding and flag handling as the UID form.
    ''' </summary>
    Public Function ISOWriteSingleBlock(ByVal BlockNumber As Byte, ByVal BlockData() As Byte, ByVal BlockSize As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean

        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        'Build Write Single Block Command
        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.WriteSingleBlock)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        'Verify length of data
        ReDim Preserve BlockData(BlockSize - 1)
        Data = New ByteWriter(True)
        Data.Write(BlockNumber)
        Data.Write(BlockData)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then
            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If
        End If

        Return Success

    End Function

    Private Function ISOWriteMultipleBlocks(ByVal UID As ULong, ByVal FirstBlockNumber As Byte, ByVal NumberOfBlocks As Byte, ByVal BlockData() As Byte, ByVal WriteOptionFlag As Boolean, ByVal BlockSize As Byte) As Boolean
        'Not Supported By S002 in Version 1.0.
        Dim Success As Boolean

        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.WriteMultipleBlocks)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        ReDim Preserve BlockData(BlockSize - 1)
        Data = New ByteWriter(True)
        Data.Write(UID)
        Data.Write(FirstBlockNumber)
        Data.Write(CType(NumberOfBlocks - 1, Byte))
        Data.Write(BlockData)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then
            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads BlocksToRead blocks from StartBlock on the tag with the given UID. The range is split
    ''' into chunks that ISOReadMultipleBlocks accepts, and each chunk is copied into one result
    ''' array. Any chunk failure returns False at once, with BlockData still Nothing.
    ''' </summary>
    Public Function ISOReadTagBuffer(ByVal UID As ULong, ByVal StartBlock As Byte, ByVal BlocksToRead As Byte, ByRef BlockData() As Byte, Optional ByVal BlockSize As Byte = 4) As Boolean

        Dim MaxBlockPerRead As Integer
        Dim TAGDATA() As Byte
        Dim CurrentBlock As Integer
        Dim LastBlock As Integer
        Dim BlocksToReadNow As Integer
        Dim BlocksPerReadMax As Integer
        Dim Data() As Byte
        Dim DataIndex As Integer

        BlockData = Nothing
        ' Uses the same chunk limit that ISOReadMultipleBlocks computes, so no chunk triggers its
        ' range exception: 7 blocks for BlockSize 4.
        MaxBlockPerRead = 32 \ BlockSize - 1

        ReDim TAGDATA((BlocksToRead * BlockSize) - 1)

        'Determine Last Block to Be Read
        LastBlock = StartBlock + BlocksToRead - 1

        BlocksPerReadMax = MaxBlockPerRead

        ' Example with StartBlock 2, BlocksToRead 10 and BlockSize 4: LastBlock is 11, and the
        ' first pass reads blocks 2 to 8 into bytes 0 to 27. The second pass starts at 9; since 9
        ' + 7 - 1 > 11, the read is trimmed to 3 blocks placed at byte 28.
        For CurrentBlock = StartBlock To LastBlock Step BlocksPerReadMax

            'Set Number of Blocks to Read
            BlocksToReadNow = MaxBlockPerRead

            'If No Enough Blocks Left To Read Then
            'Adjust Blocks to Be Read
            If ((CurrentBlock + BlocksPerReadMax - 1) > LastBlock) Then
                BlocksToReadNow = LastBlock - CurrentBlock + 1
            End If

            ReDim Data((BlockSize * BlocksToReadNow) - 1)

            'Read Blocks
            If Not ISOReadMultipleBlocks(UID, CByte(CurrentBlock), CByte(BlocksToReadNow), Data, BlockSize) Then
                ' Bytes already copied from earlier chunks are discarded, and BlockData stays
                ' Nothing.
                Return False
            End If

            'Calculate Starting Index of Data to Be Added To Array
            DataIndex = (CurrentBlock - StartBlock) * BlockSize

            'Add Data to Array
            Array.Copy(Data, 0, TAGDATA, DataIndex, Data.Length)

        Next

        ' With BlocksToRead 0, TAGDATA is empty and the loop never runs, so the result is True
        ' with a zero-length array.
        BlockData = TAGDATA
        Return True

    End Function

    ''' <summary>
    ''' Non-addressed form of the chunked read, with the same chunking and failure handling.
    ''' </summary>
    Public Function ISOReadTagBuffer(ByVal StartBlock As Byte, ByVal BlocksToRead As Byte, ByRef BlockData() As Byte, Optional ByVal BlockSize As Byte = 4) As Boolean

        Dim MaxBlockPerRead As Integer
        Dim TAGDATA() As Byte
        Dim CurrentBlock As Integer
        Dim LastBlock As Integer
        Dim BlocksToReadNow As Integer
        Dim BlocksPerReadMax As Integer
        Dim Data() As Byte
        Dim DataIndex As Integer

        BlockData = Nothing
        MaxBlockPerRead = 32 \ BlockSize - 1

        ReDim TAGDATA((BlocksToRead * BlockSize) - 1)

        'Determine Last Block to Be Read
        LastBlock = StartBlock + BlocksToRead - 1

        BlocksPerReadMax = MaxBlockPerRead

        For CurrentBlock = StartBlock To LastBlock Step BlocksPerReadMax

            'Set Number of Blocks to Read
            BlocksToReadNow = MaxBlockPerRead

            'If No Enough Blocks Left To Read Then
            'Adjust Blocks to Be Read
            If ((CurrentBlock + BlocksPerReadMax - 1) > LastBlock) Then
                BlocksToReadNow = LastBlock - CurrentBlock + 1
            End If

            ReDim Data((BlockSize * BlocksToReadNow) - 1)

            'Read Blocks
            If Not ISOReadMultipleBlocks(CByte(CurrentBlock), CByte(BlocksToReadNow), Data, BlockSize) Then
                Return False
            End If

            'Calculate Starting Index of Data to Be Added To Array
            DataIndex = (CurrentBlock - StartBlock) * BlockSize

            'Add Data to Array
            Array.Copy(Data, 0, TAGDATA, DataIndex, Data.Length)

        Next

        BlockData = TAGDATA
        Return True

    End Function


    ''' <summary>
    ''' Writes BlocksToWrite consecutive blocks one ISO write at a time, non-addressed. BlockData is
    ''' first cut or zero-padded to BlocksToWrite * BlockSize bytes. The first failed block ends the
    ''' call with False, and blocks already written stay written.
    ''' </summary>
    Public Function ISOWriteTagBuffer(ByVal StartBlock As Byte, ByVal BlocksToWrite As Integer, ByVal BlockData() As Byte, ByVal BlockSize As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim StartIndex As Integer
        Dim StopBlock As Integer
        Dim CurrentBlock As Integer
        Dim CurrentBlockData() As Byte

        StartIndex = 0
        ReDim CurrentBlockData(BlockSize - 1)
        ReDim Preserve BlockData(BlocksToWrite * BlockSize - 1)

        'Verify Blocks To Write
        StopBlock = StartBlock + BlocksToWrite

        ' The For range reaches one block past the last one to write, but the size check at the
        ' end of each pass exits first. With StartBlock 5, BlocksToWrite 3 and BlockSize 4, blocks
        ' 5, 6 and 7 get bytes 0-3, 4-7 and 8-11; StartIndex then reaches 12 and the loop ends.
        For CurrentBlock = StartBlock To StopBlock

            'Verify Block Data
            Array.Copy(BlockData, StartIndex, CurrentBlockData, 0, BlockSize)
            StartIndex += BlockSize

            If Not ISOWriteSingleBlock(CByte(CurrentBlock), CurrentBlockData, BlockSize, WriteOptionFlag) Then
                ' Blocks written before the failing one are not rolled back.
                Return False
            End If

            If (StartIndex >= (BlocksToWrite * BlockSize)) Then
                Exit For
            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Addressed variant of the block-by-block write, sending every block to the tag with the given
    ''' UID.
    ''' </summary>
    Public Function ISOWriteTagBuffer(ByVal UID As ULong, ByVal StartBlock As Byte, ByVal BlocksToWrite As Integer, ByVal BlockData() As Byte, ByVal BlockSize As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim StartIndex As Integer
        Dim StopBlock As Integer
        Dim CurrentBlock As Integer
        Dim CurrentBlockData() As Byte

        StartIndex = 0
        ReDim CurrentBlockData(BlockSize - 1)
        ReDim Preserve BlockData(BlocksToWrite * BlockSize - 1)

        'Verify Blocks To Write
        StopBlock = StartBlock + BlocksToWrite

        For CurrentBlock = StartBlock To StopBlock

            'Verify Block Data
            Array.Copy(BlockData, StartIndex, CurrentBlockData, 0, BlockSize)
            StartIndex += BlockSize

            If Not ISOWriteSingleBlock(UID, CByte(CurrentBlock), CurrentBlockData, BlockSize, WriteOptionFlag) Then
                Return False
            End If

            If (StartIndex >= (BlocksToWrite * BlockSize)) Then
                Exit For
            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Writes the DSFID byte of the tag with the given UID, sent as an alike writing request.
    ''' </summary>
    Public Function ISOWriteDSFID(ByVal UID As ULong, ByVal DSFID As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.WriteDSFID)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(UID)
        Data.Write(DSFID)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Non-addressed DSFID write; the ISO data is the DSFID byte alone.
    ''' </summary>
    Public Function ISOWriteDSFID(ByVal DSFID As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.WriteDSFID)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(DSFID)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Locks the DSFID of the tag with the given UID; the UID itself is the only ISO data.
    ''' </summary>
    Public Function ISOLockDSFID(ByVal UID As ULong, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.LockDSFID)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(UID)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Non-addressed DSFID lock. The ISO command carries no data, so SetData is never called.
    ''' </summary>
    Public Function ISOLockDSFID(ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.LockDSFID)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Writes the AFI byte of the tag with the given UID.
    ''' </summary>
    Public Function ISOWriteAFI(ByVal UID As ULong, ByVal AFI As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.WriteAFI)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(UID)
        Data.Write(AFI)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Non-addressed AFI write; the ISO data is the AFI byte alone.
    ''' </summary>
    Public Function ISOWriteAFI(ByVal AFI As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.WriteAFI)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(AFI)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Locks the AFI of the tag with the given UID.
    ''' </summary>
    Public Function ISOLockAFI(ByVal UID As ULong, ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Data As ByteWriter
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, ISO15693.CommandId.LockAFI)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        Data = New ByteWriter(True)
        Data.Write(UID)
        ISOCmd.SetData(Data.Data)

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

    ''' <summary>
    ''' Non-addressed AFI lock with no ISO data.
    ''' </summary>
    Public Function ISOLockAFI(ByVal WriteOptionFlag As Boolean) As Boolean
        Dim Success As Boolean
        Dim ISOCmd As ISO15693Command
        Dim Response As ISO15693Response

        'Set default values
        Success = False

        ISOCmd = New ISO15693Command(RequestFlags.HighDataRate, ISO15693.CommandId.LockAFI)
        Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or RequestFlags.SetWriteOptionFlag
        End If

        If ISOCmdExec(S002ISO15693RequestType.AlikeWritingRequest Or S002ISO15693RequestType.UseSavedAirProtocol, ISOCmd, Response) Then

            If Response.IsError Then
                mError = CType(Response.ErrId, Integer)
            Else
                Success = True
            End If

        End If

        Return Success
    End Function

#End Region

#End Region

#Region " C270 ICode"
    ''' <summary>
    ''' Reads blocks 0 and 1 of a C270 tag and joins them into a 64-bit UID. TagUID is left
    ''' unchanged when the read fails.
    ''' </summary>
    Public Function C270ReadTag(ByVal ReadType As C270ReadType, ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByVal TimeSlot As Byte, ByRef TagUID As ULong) As Boolean
        Dim Success As Boolean
        Dim BlockData() As UInt32

        Success = False
        BlockData = Nothing

        If C270ReadBlocks(ReadType, 0, 2, FamilyCode, ApplicationNumber, TimeSlot, BlockData) Then

            If Not ((BlockData Is Nothing) OrElse (BlockData.Length <> 2)) Then
                ' Block 1 is the high word and block 0 the low word: block 0 = &H11223344 and
                ' block 1 = &H55667788 give &H5566778811223344.
                TagUID = (CType(BlockData(1), ULong) << 32) + BlockData(0)
                Success = True
            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Unselected read using the caller's family code and application number; the time slot is not
    ''' sent for this read type.
    ''' </summary>
    Public Function C270UnselectedReadTag(ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByRef TagUID As ULong) As Boolean
        Return C270ReadTag(C270ReadType.UnselectedRW, FamilyCode, ApplicationNumber, 0, TagUID)
    End Function

    ''' <summary>
    ''' Unselected read with the family code and application number both 0.
    ''' </summary>
    Public Function C270UnselectedReadTag(ByRef TagUID As ULong) As Boolean
        Return C270ReadTag(C270ReadType.UnselectedRW, 0, 0, 0, TagUID)
    End Function

    ''' <summary>
    ''' Selected read of the chip in TimeSlot; the family code and application number are not sent
    ''' for this read type.
    ''' </summary>
    Public Function C270SelectedReadTag(ByVal TimeSlot As Byte, ByRef TagUID As ULong) As Boolean
        Return C270ReadTag(C270ReadType.SelectedRW, 0, 0, TimeSlot, TagUID)
    End Function

    ''' <summary>
    ''' Byte-array form: reads through the UInt32 overload, then flattens the words with ByteWriter
    ''' at 4 bytes per block.
    ''' </summary>
    Public Function C270ReadBlocks(ByVal ReadType As C270ReadType, ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByVal TimeSlot As Byte, ByRef BlockData() As Byte) As Boolean
        Dim Success As Boolean
        Dim Data As UInt32()

        Success = False
        Data = Nothing

        BlockData = Nothing

        If C270ReadBlocks(ReadType, FirstBlock, NumBlocks, FamilyCode, ApplicationNumber, TimeSlot, Data) Then

            Dim w As New ByteWriter

            w.Write(Data)
            BlockData = w.Data

            Success = True
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Reads NumBlocks 32-bit blocks from a C270 tag. The payload is the first block and the count,
    ''' followed by the time slot for a selected read or the family code and application number for
    ''' an unselected one. The reply must be one item of exactly 4 bytes per block.
    ''' </summary>
    Public Function C270ReadBlocks(ByVal ReadType As C270ReadType, ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByVal TimeSlot As Byte, ByRef BlockData() As UInt32) As Boolean
        Dim Success As Boolean

        Dim Command As New S002Command(CommandId.C270ReadBlocks)
        Dim SRADResponse As S002Response = Nothing
        Dim Data As ByteWriter
        Dim Reader As ByteReader

        Success = False

        If Not [System].Enum.IsDefined(GetType(C270ReadType), ReadType) Then
            Throw New ArgumentException("Invalid ICode Read Type", "ReadType")
        End If

        If NumBlocks < 0 Then
            Throw New ArgumentException("Number of Blocks Can NOT be Negative", "NumBlocks")
        End If

        ' Only blocks 0 to 15 can be addressed. FirstBlock 14 with NumBlocks 2 ends at 15 and
        ' passes; with NumBlocks 3 it ends at 16 and throws.
        If ((FirstBlock + NumBlocks - 1) > 15) Then
            Throw New ArgumentException("Invalid First Block, Number of Block Combination")
        End If

        BlockData = Nothing

        Data = New ByteWriter(False)
        Data.Write(FirstBlock)
        Data.Write(NumBlocks)

        Select Case ReadType
            Case C270ReadType.SelectedRW
                Data.Write(TimeSlot)

            Case C270ReadType.UnselectedRW
                Data.Write(FamilyCode)
                Data.Write(ApplicationNumber)

        End Select

        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, SRADResponse) Then

            If SRADResponse.IsError Then
                mError = CType(SRADResponse.ErrId, Byte)
            ElseIf Not ((SRADResponse.Data Is Nothing) OrElse (SRADResponse.Data.Count <> 1) OrElse (SRADResponse.Data(0).Length <> (NumBlocks * 4))) Then

                ' ReadUInt32Array splits the reply into NumBlocks words, so 8 bytes become two.
                Reader = New ByteReader(SRADResponse.Data(0))
                BlockData = Reader.ReadUInt32Array(NumBlocks)
                Success = True

            End If

        End If

        Return Success

    End Function

    ''' <summary>
    ''' These four wrappers fix the read type and pass zero for the parameters that read type does
    ''' not send.
    ''' </summary>
    Public Function C270UnselectedReadBlocks(ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByRef BlockData() As Byte) As Boolean
        Return C270ReadBlocks(C270ReadType.UnselectedRW, FirstBlock, NumBlocks, FamilyCode, ApplicationNumber, 0, BlockData)
    End Function

    Public Function C270UnselectedReadBlocks(ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByRef BlockData() As UInt32) As Boolean
        Return C270ReadBlocks(C270ReadType.UnselectedRW, FirstBlock, NumBlocks, FamilyCode, ApplicationNumber, 0, BlockData)
    End Function

    Public Function C270SelectedReadBlocks(ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByVal TimeSlot As Byte, ByRef BlockData() As Byte) As Boolean
        Return C270ReadBlocks(C270ReadType.SelectedRW, FirstBlock, NumBlocks, 0, 0, TimeSlot, BlockData)
    End Function

    Public Function C270SelectedReadBlocks(ByVal FirstBlock As Byte, ByVal NumBlocks As Byte, ByVal TimeSlot As Byte, ByRef BlockData() As UInt32) As Boolean
        Return C270ReadBlocks(C270ReadType.SelectedRW, FirstBlock, NumBlocks, 0, 0, TimeSlot, BlockData)
    End Function

    ''' <summary>
    ''' Runs the C270 select with a family code, an application number and a slot count. It returns
    ''' the used-slot mask, a count byte, and the number of set bits in the mask as TotalTags. All
    ''' three outputs are zeroed before sending, so they read 0 whenever the method returns False.
    ''' </summary>
    Public Function C270Select(ByVal FamilyCode As Byte, ByVal ApplicationNumber As Byte, ByVal MaxTimeSlots As Byte, ByRef UsedTimeSlots As UShort, ByRef UnselectedChips As Byte, ByRef TotalTags As Integer) As Boolean
        Dim Success As Boolean
        Dim Command As New S002Command(CommandId.C270Select)
        Dim SRADResponse As S002Response = Nothing
        Dim Data As ByteWriter
        Dim Reader As ByteReader

        Success = False

        ' IsConnected also requires a successful identification, so an open link whose reader was
        ' never identified is refused here even though TxCmdRxRsp alone would send.
        If Not IsConnected Then
            Throw New InvalidOperationException("Reader is Not Connected")
        End If

        ' Only 1, 4, 8 or 16 slots are accepted; a value such as 2 throws before anything is sent.
        Select Case MaxTimeSlots
            Case 1, 4, 8, 16

            Case Else
                Throw New ArgumentException("Invalid MaxTimeSlots. Must Be 1,4,8, or 16", "MaxTimeSlots")
        End Select

        UsedTimeSlots = 0
        UnselectedChips = 0
        TotalTags = 0

        Data = New ByteWriter(False)
        Data.Write(FamilyCode)
        Data.Write(ApplicationNumber)
        Data.Write(MaxTimeSlots)
        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, SRADResponse) Then

            If SRADResponse.IsError Then
                mError = CType(SRADResponse.ErrId, Byte)
            ElseIf Not ((SRADResponse.Data Is Nothing) OrElse (SRADResponse.Data.Count <> 1) OrElse (SRADResponse.Data(0).Length <> 3)) Then

                Reader = New ByteReader(SRADResponse.Data(0))

                ' Reply layout: two bytes of used-slot mask, then one byte of unselected chips.
                UsedTimeSlots = Reader.ReadUInt16
                UnselectedChips = Reader.ReadByte
                Success = True

            End If
        End If

        If Success Then
            Dim i As Integer

            TotalTags = 0

            ' Counts the set bits in the 16-bit mask: &H0013 has bits 0, 1 and 4 set, so TotalTags
            ' is 3.
            For i = 0 To &HF
                If (UsedTimeSlots And (1 << i)) > 0 Then
                    TotalTags += 1
                End If
            Next

        End If

        Return Success

    End Function

    ''' <summary>
    ''' Byte-array form: BlockData must be exactly 4 bytes, which ByteReader turns into one UInt32
    ''' before the word overload runs.
    ''' </summary>
    Public Function C270WriteBlock(ByVal Block As Byte, ByRef TimeSlotsToWrite As UShort, ByVal BlockData() As Byte, ByRef TimeSlotsWritten As UShort) As Boolean

        If ((BlockData Is Nothing) OrElse (BlockData.Length <> 4)) Then
            Throw New ArgumentException("Invalide Blockdata Length; Must be Length 4", "Blockdata")
        End If

        Dim Data As UInt32
        Dim Reader As ByteReader

        Reader = New ByteReader(BlockData)
        Data = Reader.ReadUInt32

        Return C270WriteBlock(Block, TimeSlotsToWrite, Data, TimeSlotsWritten)

    End Function

    ''' <summary>
    ''' Writes one 32-bit word into Block of the chips in the slots set in TimeSlotsToWrite. Blocks
    ''' 0 and 1, which C270ReadTag combines into the UID, are refused.
    ''' </summary>
    Public Function C270WriteBlock(ByVal Block As Byte, ByVal TimeSlotsToWrite As UShort, ByVal BlockData As UInt32, ByRef TimeSlotsWritten As UShort) As Boolean

        Dim Success As Boolean
        Dim Command As New S002Command(CommandId.C270WriteBlock)
        Dim SRADResponse As S002Response = Nothing
        Dim Data As ByteWriter
        Dim Reader As ByteReader

        Success = False

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader is Not Connected")
        End If

        If Block <= 1 Then
            Throw New ArgumentException("Can Not write to Block 0 or Block 1", "Block")
        End If

        Data = New ByteWriter(False)
        ' Payload: the block number, the 4 data bytes, then the 2-byte slot mask.
        Data.Write(Block)
        Data.Write(BlockData)
        Data.Write(TimeSlotsToWrite)
        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, SRADResponse) Then

            If SRADResponse.IsError Then
                mError = CType(SRADResponse.ErrId, Byte)
            ElseIf Not ((SRADResponse.Data Is Nothing) OrElse (SRADResponse.Data.Count <> 1) OrElse (SRADResponse.Data(0).Length <> 2)) Then

                Reader = New ByteReader(SRADResponse.Data(0))
                'NOTE:  Bug in Labview Version: Wrote Only First Byte.
                'Bug Was Fixed in C# and VB.Net. Both Bytes of TimeSlotswritten Are
                'Correctly Read and Checked.
                TimeSlotsWritten = Reader.ReadUInt16
                ' Success needs every requested slot to report the write. Asking for &H0007 and
                ' getting &H0005 back returns False, while TimeSlotsWritten still shows that only
                ' slots 0 and 2 took the write.
                Success = (TimeSlotsWritten = TimeSlotsToWrite)

            End If
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Sends a refresh for the slots in TimeSlotsToRefresh with the given action and returns four
    ''' 16-bit slot masks. The outputs are zeroed before the connection check, so they read 0 even
    ''' when the method throws.
    ''' </summary>
    Public Function C270Refresh(ByRef TimeSlotsToRefresh As UShort, ByVal RefreshAction As C270RefreshAction, ByRef ReservedTimeSlots As UShort, ByRef QuietProtectionMask As UShort, ByRef TimeSlotsWithChips As UShort, ByRef CollisionTimeSlot As UShort) As Boolean
        Dim Success As Boolean
        Dim Command As New S002Command(CommandId.C270Refresh)
        Dim SRADResponse As S002Response = Nothing
        Dim Reader As ByteReader

        Success = False

        ReservedTimeSlots = 0
        QuietProtectionMask = 0
        TimeSlotsWithChips = 0
        CollisionTimeSlot = 0

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader is Not Connected")
        End If

        ' [time slots to refresh][action]
        Dim Data As New ByteWriter(False)
        ' The slot mask goes first, then the action narrowed to one byte.
        Data.Write(TimeSlotsToRefresh)
        Data.Write(CType(RefreshAction, Byte))
        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, SRADResponse) Then

            If SRADResponse.IsError Then
                mError = CType(SRADResponse.ErrId, Byte)
            ElseIf Not ((SRADResponse.Data Is Nothing) OrElse (SRADResponse.Data.Count <> 1) OrElse (SRADResponse.Data(0).Length <> 8)) Then

                Reader = New ByteReader(SRADResponse.Data(0))

                ' The 8-byte reply is read as four UInt16 values in this fixed order.
                ReservedTimeSlots = Reader.ReadUInt16
                QuietProtectionMask = Reader.ReadUInt16
                TimeSlotsWithChips = Reader.ReadUInt16
                CollisionTimeSlot = Reader.ReadUInt16

                Success = True

            End If
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Sends the reset-quiet command with no payload and decodes the same four masks as
    ''' C270Refresh; these outputs are also zeroed first.
    ''' </summary>
    Public Function C270ResetQuiet(ByRef ReservedTimeSlots As UShort, ByRef QuietProtectionMask As UShort, ByRef TimeSlotsWithChips As UShort, ByRef CollisionTimeSlot As UShort) As Boolean
        Dim Success As Boolean
        Dim Command As New S002Command(CommandId.C270ResetQuiet)
        Dim SRADResponse As S002Response = Nothing
        Dim Reader As ByteReader

        Success = False

        ReservedTimeSlots = 0
        QuietProtectionMask = 0
        TimeSlotsWithChips = 0
        CollisionTimeSlot = 0

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader is Not Connected")
        End If

        If TxCmdRxRsp(Command, SRADResponse) Then

            If SRADResponse.IsError Then
                mError = CType(SRADResponse.ErrId, Byte)
            ElseIf Not ((SRADResponse.Data Is Nothing) OrElse (SRADResponse.Data.Count <> 1) OrElse (SRADResponse.Data(0).Length <> 8)) Then

                Reader = New ByteReader(SRADResponse.Data(0))

                ReservedTimeSlots = Reader.ReadUInt16
                QuietProtectionMask = Reader.ReadUInt16
                TimeSlotsWithChips = Reader.ReadUInt16
                CollisionTimeSlot = Reader.ReadUInt16

                Success = True

            End If
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Halts the chips in the slots set in TimeSlotsToHalt; the reply is the 2-byte mask of slots
    ''' actually halted. It returns True whenever that reply arrives, even if it differs from the
    ''' request, unlike C270WriteBlock, which compares the masks.
    ''' </summary>
    Public Function C270Halt(ByVal TimeSlotsToHalt As UShort, ByRef HaltedTimeSlots As UShort) As Boolean
        Dim Success As Boolean
        Dim Command As New S002Command(CommandId.C270Halt)
        Dim SRADResponse As S002Response = Nothing
        Dim Data As ByteWriter
        Dim Reader As ByteReader

        Success = False

        HaltedTimeSlots = 0

        If Not IsConnected Then
            Throw New InvalidOperationException("Reader is Not Connected")
        End If

        Data = New ByteWriter(False)
        Data.Write(TimeSlotsToHalt)
        Command.SetData(Data.Data)

        If TxCmdRxRsp(Command, SRADResponse) Then

            If SRADResponse.IsError Then
                mError = CType(SRADResponse.ErrId, Byte)
            ElseIf Not ((SRADResponse.Data Is Nothing) OrElse (SRADResponse.Data.Count <> 1) OrElse (SRADResponse.Data(0).Length <> 2)) Then

                Reader = New ByteReader(SRADResponse.Data(0))
                HaltedTimeSlots = Reader.ReadUInt16
                Success = True
            End If
        End If

        Return Success

    End Function

    ''' <summary>
    ''' Returns the index of the lowest set bit in a 16-bit slot mask. A mask of 0 also returns 0,
    ''' the same as a mask with bit 0 set, so callers must test the mask for zero themselves.
    ''' </summary>
    Public Shared Function GetFirstTimeSlot(ByVal UsedTimeSlots As UShort) As Byte
        Dim i As Byte
        GetFirstTimeSlot = 0

        For i = 0 To 15
            ' For &H0018, bits 3 and 4 are set, and the scan stops at i = 3.
            If ((UsedTimeSlots >> (i And 15)) And 1) = 1 Then
                GetFirstTimeSlot = i
                Exit For
            End If
        Next

    End Function
#End Region

#Region " Tx/Rx Commands"
    ''' <summary>
    ''' Sends one command and waits for its reply. It returns True only when a reply is received, is
    ''' not an error, and its ErrId byte equals the command's FrameId. Every other outcome returns
    ''' False, and Rsp may still hold an error reply for the caller to inspect.
    ''' </summary>
    Private Function TxCmdRxRsp(ByVal Cmd As S002Command, ByRef Rsp As S002Response) As Boolean

        TxCmdRxRsp = False

        ' Checked outside the Try, so the exception reaches the caller; the C270 methods test
        ' IsConnected themselves before reaching this point.
        If Not mStxE2.IsConnected Then
            Throw New InvalidOperationException("Reader is Not Connected")
        End If

        ' Cleared first, so a caller never sees a reply left over from an earlier command.
        Rsp = Nothing

        Try

            DebugPrintS00xPayload("Tx", Cmd)

            If mStxE2.TxCommand(Cmd) Then

                ' The timed receive is parsed by S002Response.TryCreate, and a Nothing result is
                ' treated as no reply.
                Rsp = S002Response.TryCreate(mStxE2.RxResponse(CMD_RESPONSE_TIME_OUT))

                If (Not Rsp Is Nothing) Then
                    DebugPrintS00xPayload("Rx", Rsp)

                    If (Not Rsp.IsError) Then

                        ' The reply is accepted only when its ErrId echoes the command's FrameId.
                        If CType(Rsp.ErrId, Byte) = Cmd.FrameId Then
                            mError = COMMSUCCESS
                            Return True
                        Else
                            ' -9 has no case in ErrorMsg, so LastStatusMessage shows it as an
                            ' unknown code.
                            mError = -9
                        End If

                    Else

                        'what ever the error is string it back
                        mError = CType(Rsp.ErrId, Byte)
                    End If
                Else
                    'Failed rsp time out
                    mError = COMMPORTERROR
                    System.Diagnostics.Debug.WriteLine(String.Format("... Command {0} Timed Out", S002Support.CommandIdToString(Cmd.CmdId)))
                End If
            Else
                mError = COMMBUFFEREMPTY
                System.Diagnostics.Debug.WriteLine(String.Format("... Command {0} Failed Tx", S002Support.CommandIdToString(Cmd.CmdId)))
            End If

        Catch ex As Exception
            ' Exceptions from sending, receiving or parsing are only written to the debug output.
            ' The result is False, and mError is not updated in this handler.
            System.Diagnostics.Debug.WriteLine("S00x: Exception in TxCmdRxRsp: " & ex.Message)

        End Try

        Return TxCmdRxRsp

    End Function

    ''' <summary>
    ''' Conditional on DEBUG, so calls to it are dropped from builds without that symbol; the body
    ''' is empty, so even debug builds print nothing through it.
    ''' </summary>
    <System.Diagnostics.ConditionalAttribute("DEBUG")> _
    Private Shared Sub DebugPrintS00xPayload(ByVal Label As String, ByVal Frame As StxE2Frame)


    End Sub
#End Region

#Region " Properties"
    ''' <summary>
    ''' Decides from mReaderInfo whether the identified reader supports a tag type, returning True
    ''' unless one of the cases below finds a mismatch. Before any successful identification
    ''' ReaderType is Nothing, which VB compares equal to an empty string, so no model string
    ''' matches and the C210, C240 and TagIT checks pass.
    ''' </summary>
    Private Function CheckReader(ByVal TType As TagType) As Boolean

        'Check Supported Chips For Readers
        'Note:  S001 Compatibility Not Included in Library. Only 
        'limited set of commands are supported.

        'LF10149-S01R2 is an S002 Reader
        'LF11662 is an S003 Reader
        'LF11501 is an S003 Reader
        'LF11663 is an S003 programmer/Printer
        'C210 & C240 only supported up with LF10149 & LF10149-S01R2
        'C220 & C270 not supported for LF10149
        'All other chips supported by
        'LF10149, LF11662, LF11501 & LF11663

        Select Case TType
            ' C210 and C240 are refused only when the type string is exactly S003_PRINTER; every
            ' other reader passes.
            Case TagType.C210, TagType.C240

                'Assume in LF10149
                'C210 & C240 not supported
                If mReaderInfo.ReaderType = S003_PRINTER Then
                    Return False
                End If

            ' C320 requires a reader whose family is S003.
            Case TagType.C320
                If (mReaderInfo.S00xType <> S00xReader.S003) Then
                    Return False
                End If

            ' TagIT is refused on the S003_LIBRARY and S003_STANDARD models, compared by exact
            ' type string.
            Case TagType.TagIT

                If ((mReaderInfo.ReaderType = S003_LIBRARY) Or (mReaderInfo.ReaderType = S003_STANDARD)) Then
                    Return False
                End If

            ' ISO15693 is refused only on S001 readers.
            Case TagType.ISO15693

                If (mReaderInfo.S00xType = S00xReader.S001) Then
                    Return False
                End If

            Case TagType.C220, TagType.C270

            Case Else
                'Unknown Tag Type Error
                'Unknown Tag


        End Select

        ' Tag types without a refusing case, including C220, C270 and any value outside the cases,
        ' fall through to True.
        Return True
    End Function

#Region "Comm Properties"
    ''' <summary>
    ''' True only when the transport exists, its link is open and Connect identified the reader.
    ''' Otherwise the getter falls off the end, which VB returns as False.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If ((Not mStxE2 Is Nothing) AndAlso (mStxE2.IsConnected) AndAlso (mConnectionStatus = True)) Then
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Raw mError; LastStatusMessage and LastISOCMDStatusMessage give it as text.
    ''' </summary>
    Public ReadOnly Property LastStatusCode() As Integer
        Get
            Return mError
        End Get
    End Property

    ''' <summary>
    ''' Looks mError up in the library and reader table. After a failed ISOCmdExec,
    ''' LastISOCMDStatusMessage is the lookup that matches the stored code.
    ''' </summary>
    Public ReadOnly Property LastStatusMessage() As String
        Get
            Return ErrorMsg(mError)
        End Get
    End Property

    ''' <summary>
    ''' Reads the same code against the ISO status table; codes outside that table get the unknown
    ''' ISO code text with the number appended.
    ''' </summary>
    Public ReadOnly Property LastISOCMDStatusMessage() As String
        Get
            Return ISOCmdExecErrorMsg(mError)
        End Get
    End Property

#End Region

#Region "Reader Information"
    ''' <summary>
    ''' Returns the version from mReaderInfo with the reader family number appended, or "0.0.0" when
    ''' not connected.
    ''' </summary>
    Public ReadOnly Property FirmwareVersion() As String
        Get
            If (Not IsConnected) Then
                Return "0.0.0"
            Else
                ' For example, Version "2.10" with an S00xType whose value is 2 gives "2.10.2".
                Return mReaderInfo.Version & "." & CType(mReaderInfo.S00xType, Byte)
            End If

        End Get
    End Property

    ''' <summary>
    ''' ReaderType as decoded from the version reply, or an empty string when not connected.
    ''' </summary>
    Public ReadOnly Property ReaderIdentification() As String
        Get
            If (Not IsConnected) Then
                Return ""
            Else
                Return mReaderInfo.ReaderType
            End If
        End Get
    End Property
#End Region

#Region "Error Codes"
    ''' <summary>
    ''' Maps a status code to text. It covers the negative library codes, single-byte reader error
    ''' codes, and a few values above 255 that no single reader byte can hold.
    ''' </summary>
    Private Shared ReadOnly Property ErrorMsg(ByVal ErrCode As Integer) As String
        Get
            Select Case ErrCode
                Case COMMSUCCESS  ' just for troubleshooting...
                    Return "Ok"

                ' COMMPORTERROR and COMMBUFFEREMPTY share one message, so the text alone cannot
                ' tell a missing reply from a failed send.
                Case COMMPORTERROR
                    Return "Unable To Communicate With The Tag Reader.  Check Power As Well As All Cables."

                Case COMMBUFFEREMPTY
                    Return "Unable To Communicate With The Tag Reader.  Check Power As Well As All Cables."

                Case COMMFAILEDCRC
                    Return "Failed CRC-16 check"

                Case COMMINVBUFSIZE
                    Return "Invalid Buffer Size. Must Use Buffer Size Of 223."

                Case COMMANDNOTSUPPORTED
                    Return "Command Not Supported by This Reader"

                Case COMMINVPAR
                    Return "Invalid Parameter"

                Case COMMREADERERROR
                    Return "General Reader System Error"

                Case &H1
                    Return "RFID Reader Is Not Active!!!" & Chr(10) & Chr(10) & "Please Call The Function OpenReader"

                Case &H2
                    Return "No TagIT ChipAddress!!!" & Chr(10) & Chr(10) & "A TagIT Chip MUST Be Scanned To Write Data"

                Case &H37
                    Return "COM Port Already Is In Use. Stop Active Sync."

                    'Programmer Error Codes
                Case &H80
                    Return "Unknown Tag"

                Case &H81
                    Return "Incorrect Number Of Pages!"

                Case &H82
                    Return "Invalid Number of Pages and/or Number of Blocks"

                Case &H83
                    Return "Incompatible Number Of Pages To Be Returned With The Origin"

                Case &H85
                    Return "Either Password 0 or 1"

                Case &H86
                    Return "Incorrect Chip Configuration for this Command"

                Case &H87
                    Return "Synchronization Time Out: RF Is Not Turned On!"

                Case &H88
                    Return "RF is NOT On"

                Case &H8A
                    Return "Standalone Mode Command Setting Error"

                Case &H8B
                    Return "Standalone Mode IO Setting Error"

                Case &H8C
                    Return "Command Failed Because The EEPROM Is Faulty"

                Case &H8D
                    Return "RF is in LOW Power"

                Case &H8E
                    Return "Command Not Allowed in a Network Configuration"

                Case &H8F
                    Return "No Chip to Scan"

                Case &H96
                    Return "No Pins Allocated!"

                Case &HA0
                    Return "Unknown Command"

                Case &HA2
                    Return "Incorrect Setup"

                Case &HA3
                    Return "Impossible In Trigger Mode"

                Case &HA4
                    Return "Incorrect Number of Data"

                Case &HAB
                    Return "Missing LED Control Operand Field"

                Case &HAF
                    Return "EEPROM Failure"

                Case &HC0
                    Return "Non Valid Tag ATR: Memory Size Bits ms[2..0] Not Supported!"

                Case &HC1
                    Return "No Tag Detected"

                Case &HC2
                    Return "2 To Miller Period Superior To The Maximum Value"

                Case &HC3
                    Return "2 To Miller Period Superior To The Minimum Value"

                Case &HC4
                    Return "No Chip Found In The Field"

                Case &HC5
                    Return "Can NOT Read the Chip"

                Case &HC6
                    Return "Frame Disappeared"

                Case &HC7
                    Return "Incorrect Password"

                Case &HC8
                    Return "Error with Write Checking"

                Case &HC9
                    Return "Impossible to Write Data in Block 7 Page 3 (C240)"

                Case &HCA
                    Return "Locked Access or Temporary Inhibition Chip (C240)"

                Case &HCB
                    Return "Error in Temporary Inhibition Wake Up (C240)"

                Case &HCC
                    Return "Collision"

                Case &HCD
                    Return "Impossible Read After Write"

                Case &HCE
                    Return "Incorrect Location Number (C270)"

                Case &HD0
                    Return "Tag-IT™ Command Unavailable"

                Case &HD1
                    Return "Tag-IT™ Block Can NOT be Accessed"

                Case &HD2
                    Return "Tag-IT™ Block is Write Protected"

                Case &HD3
                    Return "Failure During Tag-IT™ Block Lock"

                Case &HE0
                    Return "Too Many C220 Chips in the Field to Write"

                Case &HE3
                    Return "Failed Security Check"

                Case &HFA
                    Return "Login Failed!"

                Case &HFB
                    Return "Clear Access Rights Failed!"

                Case &HFC
                    Return "TagIT Get Chip Version Command Failed"

                Case &H12D
                    Return "Incorrect Read Type For This Chip - Must Be 1 or 2"

                Case &H12E
                    Return "Not All Time Slot Blocks Were Written"

                Case &H3E6
                    Return "Invalid COM Port"

                Case &H3E7
                    Return "Failed Security Check"

                ' Any unmapped code, including the -9 from TxCmdRxRsp, is reported with its
                ' number.
                Case Else
                    'Error code unknown...
                    Return String.Format("Unknown SRAD Error Code: {0}", ErrCode)

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Maps the ISO status codes stored by ISOCmdExec to short text; any other value is reported as
    ''' unknown with its number.
    ''' </summary>
    Private Shared ReadOnly Property ISOCmdExecErrorMsg(ByVal ErrorCode As Integer) As String
        Get

            Select Case ErrorCode
                Case S002ISO15693Errors.NoError
                    Return "Success"

                Case S002ISO15693Errors.NoTagWasRead
                    Return "No Tag"

                Case S002ISO15693Errors.ChipCollision
                    Return "Chip Collision"

                Case S002ISO15693Errors.BadFraming
                    Return "Bad Framing"

                Case S002ISO15693Errors.BadCRC
                    Return "Bad CRC"

                Case S002ISO15693Errors.UASIBufferFull
                    Return "Buffer Full"
                Case Else
                    'Error Code Unknown
                    Return "Unkown ISO Error Code: " & ErrorCode

            End Select

        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
