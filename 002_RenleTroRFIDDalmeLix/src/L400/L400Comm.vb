' Wraps the L400 reader's command set so that each reader command is one method returning True
' only when the reader answered with a reply of the expected shape. Most methods build an
' L400Command, pass it to TxCmdRxRsp, which sends it over the single shared StxNG link and waits
' up to CMD_RESPONSE_TIME_OUT ms for a reply, then check the reply's data length and parse it into
' ByRef outputs. Failures are recorded rather than thrown: mError, and mISOError for ISO15693
' block operations, are overwritten on each call and read back through the LastStatus and
' LastISO15693 properties, so they must be read right after a False return and before the next
' command. A Connect method has to succeed first, because TxCmdRxRsp throws while the link is
' down. ISO15693 block reads and writes take two round trips: the command, then an EventsPoll
' whose first tag event carries the tag's own result.
Imports RenleTro.Communications
Imports RenleTro.Logger
Imports RenleTro.RFID.ISO15693

Namespace L400

    ''' <summary>
    ''' Holds one StxNG link plus the status of the most recent exchange. No locking is done here
    ''' around the request/response exchange or around mError and mISOError, which every command
    ''' method writes.
    ''' </summary>
    Public Class L400Comm

        ' Attributes
        Public Const DEFAULT_TCP_IP_PORT As Integer = 4000
        ''' <summary>
        ''' Default speed used by ConnectSerial; the other serial settings are fixed in that method
        ''' rather than taken from here.
        ''' </summary>
        Public Const DEFAULT_BAUD_RATE As Integer = 115200

        ''' <summary>
        ''' Reported by DLLVersion; it describes this wrapper and is not read from the reader.
        ''' </summary>
        Private Const CLASSVERSION As String = "1.0.0.0"
        ''' <summary>
        ''' Used here only to seed CMD_RESPONSE_TIME_OUT, so changing it also changes how long every
        ''' command waits for its reply.
        ''' </summary>
        Private Const SOCKET_CONNECT_TIMEOUT As Integer = 1000          ' in milisec
        ''' <summary>
        ''' Wait in milliseconds passed to mStxNG.RxResponse for every command; when no reply object
        ''' can be built from what arrives, TxCmdRxRsp records COMMNOTACTIVE and logs the command as
        ''' timed out.
        ''' </summary>
        Private CMD_RESPONSE_TIME_OUT As Integer = SOCKET_CONNECT_TIMEOUT
        Private MAX_TAGS_IN_QUEUE As Integer = 250
        ''' <summary>
        ''' Sent as the first payload byte of every command from RadioGetInfo onward (radio,
        ''' channel, RF, mux, tag, event, read and ISO15693 commands); RadioGetCount and the system,
        ''' interface, LCD, keypad, RTC and password commands do not carry it.
        ''' </summary>
        Private L400_RADIO_SUBSYSTEM_ID As Byte = 0

        ' Members
        Private mStxNG As New StxNG
        Private mReaderVersion As String = "0.0.0"
        ''' <summary>
        ''' Cached copy of the last successfully parsed system information; it stays Nothing until
        ''' SystemGetInformation succeeds and is not refreshed by any other method.
        ''' </summary>
        Private mSystemInfo As SystemInformation
        ''' <summary>
        ''' Status of the last exchange. TxCmdRxRsp sets it from the transport and reply id, and the
        ''' calling method may then overwrite it with a length error, or with ISO15693Error in the
        ''' single-block write.
        ''' </summary>
        Private mError As StatusCodes
        ''' <summary>
        ''' Written only by the three ISO15693 block methods, and only when their first polled event
        ''' is a TagRead with error type 0; on every other path it keeps the value from an earlier
        ''' call.
        ''' </summary>
        Private mISOError As ISO15693.ErrorId


        '************************************* Properties *************************************************

        Public ReadOnly Property IsConnected() As Boolean
            Get
                ' TxCmdRxRsp and ISO15693WriteTagBuffer consult this and throw
                ' InvalidOperationException when it is False, so checking it first avoids
                ' exceptions from command methods.
                Return mStxNG.IsConnected
            End Get
        End Property


        ' Error message for the last error  
        Public ReadOnly Property LastStatusMessage() As String
            Get
                ' Text is derived from mError by ErrorMsg, so it describes the same call as
                ' LastStatusCode; for ISO15693Error it also embeds the current ISO error text.
                Return ErrorMsg(mError)
            End Get
        End Property
        Public ReadOnly Property LastStatusCode() As StatusCodes
            Get
                Return mError
            End Get
        End Property

        Public ReadOnly Property LastISO15693ErrorCode() As ISO15693.ErrorId
            Get
                Return mISOError
            End Get
        End Property
        Public ReadOnly Property LastISO15693ErrorMessage() As String
            Get
                ' Converts mISOError whatever mError currently says, so after a non-ISO command
                ' this can still show the outcome of an earlier tag operation.
                Return ISO15693.ErrorIdToString(mISOError)
            End Get
        End Property

        Public ReadOnly Property DLLVersion() As String
            Get
                Return CLASSVERSION
            End Get
        End Property

        Public ReadOnly Property ReaderSystemInformation() As SystemInformation
            Get
                ' Returns the cached value only and does not contact the reader; call
                ' SystemGetInformation first, otherwise this is Nothing.
                Return mSystemInfo
            End Get
        End Property


        '************************************************************************************************
        '*********************************** Basic Functionality ****************************************
        '************************************************************************************************
        Public Sub Connect(ByVal ByteStreamObject As ByteStreamIO)
            ' Uses a transport the caller already built; ConnectEthernet and ConnectSerial let
            ' StxNG build its own from address or port settings.
            mStxNG.Connect(ByteStreamObject)
        End Sub

        Public Sub ConnectEthernet(ByVal IPAddress As String, Optional ByVal Port As Integer = DEFAULT_TCP_IP_PORT)
            ' Port defaults to 4000 when omitted.
            mStxNG.ConnectEthernet(IPAddress, Port)
        End Sub

        Public Sub ConnectSerial(ByVal ComPort As String, Optional ByVal BaudRate As Integer = DEFAULT_BAUD_RATE)
            ' Only the COM port name and baud rate are configurable here; the frame is always no
            ' parity, 8 data bits and one stop bit.
            mStxNG.ConnectSerial(ComPort, BaudRate, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
        End Sub

        Public Sub Disconnect()
            ' After this, every command method throws InvalidOperationException from TxCmdRxRsp
            ' until a Connect method succeeds again.
            mStxNG.Disconnect()
        End Sub

        ''' <summary>
        ''' The parameter is Optional ByRef, so a caller can omit it and read the result afterwards
        ''' from ReaderSystemInformation, since a successful call caches it either way.
        ''' </summary>
        Public Function SystemGetInformation(Optional ByRef SysInfo As SystemInformation = Nothing) As Boolean

            Dim Cmd As L400Command
            ' Cleared first so a failed call never leaves an earlier value in the caller's
            ' variable.
            SysInfo = Nothing
            ' Each command method starts from False and assigns True only after both the exchange
            ' and the length check pass; with the function-name assignment style, the last value
            ' assigned is what End Function returns.
            SystemGetInformation = False
            Cmd = New L400Command(CommandId.SYSTEM_GET_INFORMATION)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' The reply has a variable length and only a lower bound is enforced: 10 or more
                ' bytes are handed to the parser, while 9 or fewer replace the OKAY just set by
                ' TxCmdRxRsp with InvalidReplyLength.
                If Rsp.DataLength > 9 Then
                    SysInfo = SystemInformation.TryParse(Rsp)
                    ' Stored before returning so ReaderSystemInformation reflects the latest
                    ' successful query.
                    mSystemInfo = SysInfo
                    SystemGetInformation = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function SystemSetInformation(ByVal Description As String, ByVal Location As String, ByVal eMail As String) As Boolean


            Dim Cmd As L400Command

            SystemSetInformation = False
            ' The three strings are appended in the order description, location, e-mail; how each
            ' string is framed on the wire is decided by L400Command.AppendData.
            Cmd = New L400Command(CommandId.SYSTEM_SET_INFORMATION)
            Cmd.AppendData(Description)
            Cmd.AppendData(Location)
            Cmd.AppendData(eMail)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' Set commands expect an empty acknowledgement; a reply with any payload is
                ' treated as a length error even though the reader reported no error.
                If Rsp.DataLength = 0 Then
                    SystemSetInformation = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '****************************** Serial Port Settings ********************************************
        '************************************************************************************************

        Public Function SerialGetConfig(ByRef BaudRate As BaudRates) As Boolean

            ' Reads the reader's configured serial speed as one byte cast to the BaudRates enum.
            Dim Cmd As L400Command

            SerialGetConfig = False
            ' Preset to 115200 so the caller's variable holds a defined value even when the call
            ' fails.
            BaudRate = BaudRates.BAUD_115200
            Cmd = New L400Command(CommandId.SERIAL_GET_CONFIG)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    ' The byte is cast without a range check, so a value outside the enum passes
                    ' through as its plain number.
                    BaudRate = CType(Rsp.GetUInt8(0), BaudRates)
                    SerialGetConfig = True
                Else
                    ' A wrong length here is recorded as UnexpectedReply, while the other getters
                    ' use InvalidReplyLength for the same situation.
                    mError = StatusCodes.UnexpectedReply
                End If
            End If

        End Function

        Public Function SerialSetConfig(ByVal BaudRate As BaudRates) As Boolean

            Dim Cmd As L400Command

            SerialSetConfig = False
            ' The enum's byte value is the whole payload, passed through the constructor overload
            ' that takes a data byte.
            Cmd = New L400Command(CommandId.SERIAL_SET_CONFIG, CType(BaudRate, Byte))
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    SerialSetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function SerialGetStatus(ByRef Status As SerialStatus) As Boolean

            ' Reads the serial interface status, which is accepted only as a 17-byte reply parsed
            ' by SerialStatus.TryParse.
            Dim Cmd As L400Command

            SerialGetStatus = False
            Status = Nothing
            Cmd = New L400Command(CommandId.SERIAL_GET_STATUS)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 17 Then
                    Status = SerialStatus.TryParse(Rsp)
                    SerialGetStatus = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '********************************** USB Settings ************************************************
        '************************************************************************************************

        Public Function USBGetStatus(ByRef Status As USBStatus) As Boolean

            ' Reads the USB interface status into a USBStatus built by USBStatus.TryParse.
            Dim Cmd As L400Command

            USBGetStatus = False
            Status = Nothing
            Cmd = New L400Command(CommandId.USB_GET_STATUS)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' Two reply sizes are accepted, 17 bytes or a single byte, so USBStatus.TryParse
                ' has to handle both; any other length is a length error.
                If Rsp.DataLength = 17 OrElse Rsp.DataLength = 1 Then
                    Status = USBStatus.TryParse(Rsp)
                    USBGetStatus = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '******************************* Ethernet Settings **********************************************
        '************************************************************************************************

        Public Function EthernetGetConfig(ByRef Config As EthernetConfig) As Boolean

            ' Reads the network settings; the reply must be exactly 17 bytes and is decoded by
            ' EthernetConfig.TryParse.
            Dim Cmd As L400Command

            EthernetGetConfig = False
            Config = Nothing
            Cmd = New L400Command(CommandId.ETHERNET_GET_CONFIG)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 17 Then
                    Config = EthernetConfig.TryParse(Rsp)
                    EthernetGetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function EthernetSetConfig(ByVal Config As EthernetConfig) As Boolean
            Dim Cmd As L400Command

            EthernetSetConfig = False
            Cmd = New L400Command(CommandId.ETHERNET_SET_CONFIG)
            ' Payload order is DHCP flag, IP address, network mask, gateway, DNS; the byte form of
            ' each field comes from the AppendData overload matching its property type.
            Cmd.AppendData(Config.DHCPEnabled)
            Cmd.AppendData(Config.IPAddress)
            Cmd.AppendData(Config.NetworkMask)
            Cmd.AppendData(Config.Gateway)
            Cmd.AppendData(Config.DNS)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    EthernetSetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function EthernetGetStatus(ByRef Status As EthernetStatus) As Boolean

            ' Reads the network status into an EthernetStatus built by EthernetStatus.TryParse.
            Dim Cmd As L400Command

            EthernetGetStatus = False
            Status = Nothing
            Cmd = New L400Command(CommandId.ETHERNET_GET_STATUS)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' Three reply sizes are accepted, 39, 7 or 1 bytes, and the same parser receives
                ' all of them; any other length is rejected before parsing.
                If Rsp.DataLength = 39 OrElse Rsp.DataLength = 7 OrElse Rsp.DataLength = 1 Then
                    Status = EthernetStatus.TryParse(Rsp)
                    EthernetGetStatus = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '************************************ Heartbeat *************************************************
        '************************************************************************************************

        Public Function HeartbeatGetConfig(ByRef Config As Byte) As Boolean

            ' Reads the heartbeat setting as a single raw byte.
            Dim Cmd As L400Command

            HeartbeatGetConfig = False
            ' Assigning Nothing to a Byte gives 0, so a failed call leaves the caller with 0.
            Config = Nothing
            Cmd = New L400Command(CommandId.HEARTBEAT_GET_CONFIG)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    ' The byte is taken straight from Rsp.Data instead of through GetUInt8; the
                    ' value is returned uninterpreted.
                    Config = Rsp.Data(0)
                    HeartbeatGetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function HeartbeatSetConfig(ByVal Config As Byte) As Boolean
            Dim Cmd As L400Command

            HeartbeatSetConfig = False
            ' The setting byte is the whole payload, and success requires an empty
            ' acknowledgement.
            Cmd = New L400Command(CommandId.HEARTBEAT_SET_CONFIG, Config)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    HeartbeatSetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '*************************************** StxNG **************************************************
        '************************************************************************************************

        Public Function StxNGGetConfig(ByRef PrimaryTCPPort As UInt16, ByRef SecondaryTCPPort As UInt16) As Boolean

            ' Reads the two configured StxNG TCP ports.
            Dim Cmd As L400Command

            StxNGGetConfig = False
            ' Nothing on a UInt16 is 0, so both outputs are 0 when the call fails.
            PrimaryTCPPort = Nothing
            SecondaryTCPPort = Nothing
            Cmd = New L400Command(CommandId.STXNG_GET_CONFIG)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 4 Then
                    ' The reply is two UInt16 values at offsets 0 and 2, which is why exactly 4
                    ' bytes are required; byte order is whatever GetUInt16 uses.
                    PrimaryTCPPort = Rsp.GetUInt16(0)
                    SecondaryTCPPort = Rsp.GetUInt16(2)
                    StxNGGetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function StxNGSetConfig(ByVal PrimaryTCPPort As UInt16, ByVal SecondaryTCPPort As UInt16) As Boolean
            Dim Cmd As L400Command

            StxNGSetConfig = False
            Cmd = New L400Command(CommandId.STXNG_SET_CONFIG)
            ' Appended primary first, then secondary, matching the offsets StxNGGetConfig reads
            ' them from.
            Cmd.AppendData(PrimaryTCPPort)
            Cmd.AppendData(SecondaryTCPPort)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    StxNGSetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function StxNGGetStatus(ByRef PrimaryTCPPort As UInt16, ByRef SecondaryTCPPort As UInt16) As Boolean

            ' Uses the same 4-byte, two-UInt16 reply layout as StxNGGetConfig but a separate
            ' command id.
            Dim Cmd As L400Command

            StxNGGetStatus = False
            PrimaryTCPPort = Nothing
            SecondaryTCPPort = Nothing
            Cmd = New L400Command(CommandId.STXNG_GET_STATUS)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 4 Then
                    PrimaryTCPPort = Rsp.GetUInt16(0)
                    SecondaryTCPPort = Rsp.GetUInt16(2)
                    StxNGGetStatus = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '**************************************** LCD Commands ******************************************
        '************************************************************************************************

        Public Function LCDGetBacklight(ByRef Status As Boolean) As Boolean

            ' Reading and writing the backlight share CommandId.LCD_BACKLIGHT and differ only in
            ' the payload: the query sends none, while LCDSetBacklight sends one Boolean.
            Dim Cmd As L400Command

            LCDGetBacklight = False
            Status = False
            Cmd = New L400Command(CommandId.LCD_BACKLIGHT)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    ' The single reply byte is decoded by GetBoolean.
                    Status = Rsp.GetBoolean(0)
                    LCDGetBacklight = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function LCDSetBacklight(ByVal Status As Boolean) As Boolean
            Dim Cmd As L400Command

            LCDSetBacklight = False
            ' The Boolean is passed through the constructor as the only payload item.
            Cmd = New L400Command(CommandId.LCD_BACKLIGHT, Status)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    LCDSetBacklight = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function LCDGetMode(ByRef Mode As LCDMode) As Boolean

            ' Like the backlight pair, get and set share CommandId.LCD_MODE; the query sends no
            ' payload and expects one byte back.
            Dim Cmd As L400Command

            LCDGetMode = False
            ' Preset to OFF so a failed call leaves a defined mode in the caller's variable.
            Mode = LCDMode.OFF
            Cmd = New L400Command(CommandId.LCD_MODE)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    ' Cast without range checking, so an unknown mode byte comes back as its
                    ' numeric enum value.
                    Mode = CType(Rsp.GetUInt8(0), LCDMode)
                    LCDGetMode = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function LCDSetMode(ByVal Mode As LCDMode) As Boolean
            Dim Cmd As L400Command

            LCDSetMode = False
            ' The mode's byte value is the only payload.
            Cmd = New L400Command(CommandId.LCD_MODE, CType(Mode, Byte))
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    LCDSetMode = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function LCDDisplayMessage(ByVal Line As LCDLine, ByVal Message As String) As Boolean
            Dim Cmd As L400Command
            LCDDisplayMessage = False

            ' The 16-character limit is enforced before any I/O, so an over-long message throws
            ' ArgumentException even when disconnected; a Nothing message throws from the Length
            ' access.
            If Message.Length > 16 Then Throw New ArgumentException("Max Message Length = 16", "Message")

            Cmd = New L400Command(CommandId.LCD_DISPLAY_MESSAGE)
            ' The line number goes first as one byte, followed by the text.
            Cmd.AppendData(CType(Line, Byte))
            Cmd.AppendData(Message)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    LCDDisplayMessage = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '******************************************** Keypad ********************************************
        '************************************************************************************************

        Public Function KeypadRead(ByRef Keystate As Byte) As Boolean

            ' Reads the keypad state as one byte returned uninterpreted; Keystate is 0 when the
            ' call fails.
            Dim Cmd As L400Command

            KeypadRead = False
            Keystate = Nothing
            Cmd = New L400Command(CommandId.KEYPAD_READ)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    Keystate = Rsp.GetUInt8(0)
                    KeypadRead = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '***************************************** RTC functions ****************************************
        '************************************************************************************************

        Public Function RTCGetConfig(ByRef Config As RTCConfig) As Boolean

            ' Reads the reader clock; exactly 6 bytes are required and are decoded by
            ' RTCConfig.TryParse.
            Dim Cmd As L400Command

            RTCGetConfig = False
            Config = Nothing
            Cmd = New L400Command(CommandId.RTC_GET_CONFIG)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 6 Then
                    Config = RTCConfig.TryParse(Rsp)
                    RTCGetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function RTCSetConfig(ByVal Config As RTCConfig) As Boolean
            Dim Cmd As L400Command

            RTCSetConfig = False
            Cmd = New L400Command(CommandId.RTC_SET_CONFIG)
            ' Fields are appended in the order year, month, day, hours, minutes, seconds; their
            ' encoding comes from the AppendData overloads for the property types.
            Cmd.AppendData(Config.Year)
            Cmd.AppendData(Config.Month)
            Cmd.AppendData(Config.Day)
            Cmd.AppendData(Config.Hours)
            Cmd.AppendData(Config.Minutes)
            Cmd.AppendData(Config.Seconds)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    RTCSetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '******************************* Password checking **********************************************
        '************************************************************************************************

        Public Function PwdCheckGetConfig(ByRef Config As Boolean) As Boolean

            ' Reads whether password checking is enabled, decoded from one byte by GetBoolean.
            Dim Cmd As L400Command

            PwdCheckGetConfig = False
            ' Nothing on a Boolean is False, so a failed call reports checking as disabled.
            Config = Nothing
            Cmd = New L400Command(CommandId.PWD_CHECK_GET_CONFIG)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    Config = Rsp.GetBoolean(0)
                    PwdCheckGetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function PwdCheckSetConfig(ByVal Config As Boolean) As Boolean

            Dim Cmd As L400Command

            PwdCheckSetConfig = False
            ' The flag is the whole payload, passed through the constructor.
            Cmd = New L400Command(CommandId.PWD_CHECK_SET_CONFIG, Config)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    PwdCheckSetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function PwdCheckGetStatus(ByRef Status As Boolean) As Boolean
            ' Reads the password-check status flag; Status is False when the call fails.
            Dim Cmd As L400Command

            PwdCheckGetStatus = False
            Status = Nothing
            Cmd = New L400Command(CommandId.PWD_CHECK_GET_STATUS)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    Status = Rsp.GetBoolean(0)
                    PwdCheckGetStatus = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function PwdSet(ByVal Type As AccessLevel, ByVal Password As String) As Boolean

            Dim Cmd As L400Command

            PwdSet = False
            Cmd = New L400Command(CommandId.PWD_SET)
            ' The access level byte precedes the password string, so the reader learns which level
            ' the password belongs to before reading the text.
            Cmd.AppendData(CType(Type, Byte))
            Cmd.AppendData(Password)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    PwdSet = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function PwdLogin(ByVal Password As String, ByRef GrantedAccessLevel As AccessLevel) As Boolean

            Dim Cmd As L400Command

            PwdLogin = False
            ' Preset to Anonymous so a failed login never leaves a higher level in the caller's
            ' variable.
            GrantedAccessLevel = AccessLevel.Anonymous
            Cmd = New L400Command(CommandId.PWD_LOGIN)
            Cmd.AppendData(Password)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    ' The granted level comes back as one byte cast to AccessLevel without a range
                    ' check.
                    GrantedAccessLevel = CType(Rsp.GetUInt8(0), AccessLevel)
                    PwdLogin = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function PwdLogout() As Boolean
            ' Ends the password session; success requires an empty acknowledgement.
            Dim Cmd As L400Command

            PwdLogout = False
            Cmd = New L400Command(CommandId.PWD_LOGOUT)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    PwdLogout = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '******************************************* Misc ***********************************************
        '************************************************************************************************

        Public Function SpeedBench(ByVal BytesToSend As UInt16) As Boolean
            Dim Cmd As L400Command

            SpeedBench = False
            ' The limit is checked before any I/O; the count itself is the payload, and the reader
            ' must answer with exactly that many bytes, so 512 succeeds only if a 512-byte reply
            ' arrives.
            If BytesToSend > 2040 Then Throw New ArgumentOutOfRangeException("BytesToSend", "BytesToSend Max = 2040d")
            Cmd = New L400Command(CommandId.SPEED_BENCH, BytesToSend)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = BytesToSend Then
                    SpeedBench = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function LoopBack(ByVal ByteSequence As Byte()) As Boolean

            Dim Cmd As L400Command

            LoopBack = False
            ' Lengths above 128 throw before any I/O, and a Nothing array throws from the Length
            ' access; the reply is accepted when its length equals the sent length, and the echoed
            ' bytes are not compared.
            If ByteSequence.Length > 128 Then Throw New ArgumentOutOfRangeException("ByteSequence", "ByteSequence Max Length = 128d")
            Cmd = New L400Command(CommandId.LOOP_BACK, ByteSequence)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = ByteSequence.Length Then
                    LoopBack = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function Reboot() As Boolean
            ' Requests a reader restart; True means only that the empty acknowledgement arrived
            ' before the restart.
            Dim Cmd As L400Command

            Reboot = False
            Cmd = New L400Command(CommandId.REBOOT)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    Reboot = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '*********************************** RadioGetCount **********************************************
        '************************************************************************************************

        Public Function RadioGetCount(ByRef RadioCount As Byte) As Boolean

            ' Unlike the other radio commands, this query carries no subsystem byte; it returns
            ' the radio count as one byte, 0 on failure.
            Dim Cmd As L400Command

            RadioGetCount = False
            RadioCount = Nothing
            Cmd = New L400Command(CommandId.RADIO_GET_COUNT)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    RadioCount = Rsp.GetUInt8(0)
                    RadioGetCount = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '*********************************** RadioGetInfo ***********************************************
        '************************************************************************************************

        Public Function RadioGetInfo(ByRef Info As RadioInfo) As Boolean
            Dim Cmd As L400Command

            RadioGetInfo = False
            Info = Nothing
            ' Addresses radio subsystem 0; any non-empty reply is accepted, so length validation
            ' is left entirely to RadioInfo.TryParse.
            Cmd = New L400Command(CommandId.RADIO_GET_INFO, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength > 0 Then
                    Info = RadioInfo.TryParse(Rsp)
                    RadioGetInfo = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If
        End Function

        Public Function RadioSaveConfig() As Boolean
            Dim Cmd As L400Command

            RadioSaveConfig = False
            ' Save, load and factory-load all send only the subsystem byte, expect an empty
            ' acknowledgement, and differ only in the command id.
            Cmd = New L400Command(CommandId.RADIO_SAVE_CONFIG, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    RadioSaveConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function RadioLoadConfig() As Boolean

            Dim Cmd As L400Command

            RadioLoadConfig = False
            Cmd = New L400Command(CommandId.RADIO_LOAD_CONFIG, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    RadioLoadConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function RadioLoadFactoryConfig() As Boolean
            Dim Cmd As L400Command

            RadioLoadFactoryConfig = False
            Cmd = New L400Command(CommandId.RADIO_LOAD_FACTORY_CONFIG, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    RadioLoadFactoryConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '*********************************** ChannelGetStatus *******************************************
        '************************************************************************************************

        Public Function ChannelGetStatus(ByVal ChannelNum As Byte, ByRef Status As ChannelStatus) As Boolean

            ' Payload is the subsystem byte followed by the channel number.
            Dim Cmd As L400Command

            ChannelGetStatus = False
            Cmd = New L400Command(CommandId.CHANNEL_GET_STATUS)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(ChannelNum)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' More than 2 bytes are required before parsing; Status is not cleared at the
                ' start, so on failure the caller's earlier value remains.
                If Rsp.DataLength > 2 Then
                    Status = ChannelStatus.TryParse(Rsp)
                    ChannelGetStatus = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If


        End Function

        '************************************************************************************************
        '************************************* RF functions *********************************************
        '************************************************************************************************

        Public Function RFGetConfig(ByRef RFConfig As RFConfiguration) As Boolean

            Dim Cmd As L400Command

            RFGetConfig = False
            RFConfig = Nothing
            ' Reads the RF configuration of subsystem 0; the reply must be exactly 15 bytes and is
            ' decoded by RFConfiguration.TryParse.
            Cmd = New L400Command(CommandId.RF_GET_CONFIG, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 15 Then
                    RFConfig = RFConfiguration.TryParse(Rsp)
                    RFGetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function RFSetConfig(ByVal RFConfig As RFConfiguration) As Boolean

            Dim Cmd As L400Command

            RFSetConfig = False
            ' Checked before any I/O, so a missing configuration throws ArgumentNullException even
            ' when disconnected.
            If RFConfig Is Nothing Then Throw New ArgumentNullException("RFConfig", "RFConfig cannot be Null")
            Cmd = New L400Command(CommandId.RF_SET_CONFIG)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            ' Payload order is subsystem, tag type byte, emit mask, receive mask, a UInteger zero,
            ' then output power.
            Cmd.AppendData(CType(RFConfig.RFTagType, Byte))
            Cmd.AppendData(RFConfig.EmitChannelMask)
            Cmd.AppendData(RFConfig.RcvChannelMask)
            ' A literal UInteger 0 fills this slot; in the same position MuxAddPattern sends
            ' Pattern.PhaseShiftMask.
            Cmd.AppendData(0UI)
            Cmd.AppendData(RFConfig.OutPutPower_mW)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    RFSetConfig = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function TurnRFOn() As Boolean

            Dim Cmd As L400Command

            TurnRFOn = False
            ' Switches the radio field on for subsystem 0; success requires an empty
            ' acknowledgement.
            Cmd = New L400Command(CommandId.RF_TURN_ON, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    TurnRFOn = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function TurnRFOff() As Boolean
            Dim Cmd As L400Command

            TurnRFOff = False
            ' Switches the radio field off for subsystem 0; success requires an empty
            ' acknowledgement.
            Cmd = New L400Command(CommandId.RF_TURN_OFF, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    TurnRFOff = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function RFIsOn(ByRef Value As Boolean) As Boolean

            Dim Cmd As L400Command

            RFIsOn = False
            ' Preset to False so a failed query reports the field as off.
            Value = False
            Cmd = New L400Command(CommandId.RF_IS_ON, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    Value = Rsp.GetBoolean(0)
                    RFIsOn = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '******************************** RF Tagtype multiplexing ***************************************
        '************************************************************************************************

        Public Function MuxClearPatterns() As Boolean
            Dim Cmd As L400Command

            MuxClearPatterns = False
            ' Removes all multiplexing patterns of subsystem 0; success requires an empty
            ' acknowledgement.
            Cmd = New L400Command(CommandId.MUX_CLEAR_PATTERNS, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    MuxClearPatterns = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function MuxGetNumPatterns(ByRef NumberOfPatterns As Byte) As Boolean

            Dim Cmd As L400Command

            MuxGetNumPatterns = False
            ' The pattern count comes back as one byte; the output is 0 when the call fails.
            NumberOfPatterns = Nothing
            Cmd = New L400Command(CommandId.MUX_GET_NUM_PATTERNS, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    NumberOfPatterns = Rsp.GetUInt8(0)
                    MuxGetNumPatterns = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function MuxGetPattern(ByVal PatternNumber As Byte, ByRef Pattern As MuxPattern) As Boolean
            Dim Cmd As L400Command

            MuxGetPattern = False
            ' Payload is the subsystem byte then the pattern number; the reply must be exactly 19
            ' bytes for MuxPattern.TryParse, and Pattern is not cleared on failure.
            Cmd = New L400Command(CommandId.MUX_GET_PATTERN)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(PatternNumber)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 19 Then
                    Pattern = MuxPattern.TryParse(Rsp)
                    MuxGetPattern = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function MuxAddPattern(ByVal Pattern As MuxPattern) As Boolean
            Dim Cmd As L400Command

            MuxAddPattern = False
            Cmd = New L400Command(CommandId.MUX_ADD_PATTERN)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            ' Leading fields follow the RFSetConfig order, with PhaseShiftMask in place of the
            ' zero, then MaxTime_ms and MaxRounds appended last.
            Cmd.AppendData(CType(Pattern.RFTagType, Byte))
            Cmd.AppendData(Pattern.EmitChannelMask)
            Cmd.AppendData(Pattern.RcvChannelMask)
            Cmd.AppendData(Pattern.PhaseShiftMask)
            Cmd.AppendData(Pattern.OutPutPower_mW)
            Cmd.AppendData(Pattern.MaxTime_ms)
            Cmd.AppendData(Pattern.MaxRounds)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    MuxAddPattern = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '*********************************** Tag Settings ***********************************************
        '************************************************************************************************

        Public Function TagGetParam(ByVal RFTagType As TagType, ByVal ParamId As Byte, ByRef ParamValue As UInt16) As Boolean

            ' Reads one per-tag-type parameter identified by tag type byte and parameter id,
            ' returned as one UInt16; ParamValue is 0 on failure.
            Dim Cmd As L400Command

            TagGetParam = False
            ParamValue = Nothing
            Cmd = New L400Command(CommandId.TAG_GET_PARAM)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(CType(RFTagType, Byte))
            Cmd.AppendData(ParamId)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' Exactly 2 bytes are required, read as the UInt16 at offset 0.
                If Rsp.DataLength = 2 Then
                    ParamValue = Rsp.GetUInt16(0)
                    TagGetParam = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function TagSetParam(ByVal RFTagType As TagType, ByVal ParamId As Byte, ByVal ParamValue As UInt16) As Boolean
            Dim Cmd As L400Command

            TagSetParam = False
            ' Same addressing as TagGetParam, with the UInt16 value appended last; success
            ' requires an empty acknowledgement.
            Cmd = New L400Command(CommandId.TAG_SET_PARAM)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(CType(RFTagType, Byte))
            Cmd.AppendData(ParamId)
            Cmd.AppendData(ParamValue)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    TagSetParam = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '*********************************** Reader Events **********************************************
        '************************************************************************************************

        Public Function EventGetSupportedMask(ByRef EventSupportedMask As TagEventMask, ByRef MultiEventCapable As Boolean) As Boolean

            ' Reads which tag events the reader supports and whether several may be enabled
            ' together.
            Dim Cmd As L400Command

            EventGetSupportedMask = False
            EventSupportedMask = Nothing
            MultiEventCapable = False
            Cmd = New L400Command(CommandId.EVENT_GET_SUPPORTED_MASK, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' The 5-byte reply holds the supported mask as a UInt32 at offset 0 and the
                ' multi-event flag as a Boolean at offset 4.
                If Rsp.DataLength = 5 Then
                    ' The UInt32 is cast to the TagEventMask flags enum without checking for
                    ' unknown bits.
                    EventSupportedMask = CType(Rsp.GetUInt32(0), TagEventMask)
                    MultiEventCapable = Rsp.GetBoolean(4)
                    EventGetSupportedMask = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function EventGetMask(ByRef EventMask As TagEventMask) As Boolean

            ' Reads the currently enabled event mask as a UInt32 cast to TagEventMask; exactly 4
            ' bytes are required.
            Dim Cmd As L400Command

            EventGetMask = False
            EventMask = Nothing
            Cmd = New L400Command(CommandId.EVENT_GET_MASK, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 4 Then
                    EventMask = CType(Rsp.GetUInt32(0), TagEventMask)
                    EventGetMask = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If


        End Function

        Public Function EventSetMask(ByVal EventMask As TagEventMask) As Boolean
            Dim Cmd As L400Command

            EventSetMask = False
            Cmd = New L400Command(CommandId.EVENT_SET_MASK)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            ' The mask is converted to UInt32 so it is sent in the same width EventGetMask reads
            ' it back in.
            Cmd.AppendData(CType(EventMask, UInt32))
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    EventSetMask = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function EventsPoll(ByRef TagEvents As List(Of TagEvent), ByRef BufferEmpty As Boolean) As Boolean

            ' Fetches queued tag events; the ISO15693 block methods also use it as their second
            ' round trip to obtain a tag's result.
            Dim Cmd As L400Command

            EventsPoll = False
            BufferEmpty = False
            ' A new list is always assigned, so the caller receives an empty list, never Nothing,
            ' when the call fails.
            TagEvents = New List(Of TagEvent)
            Cmd = New L400Command(CommandId.EVENTS_POLL, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' At least 2 bytes are needed before parsing starts; per-event lengths are not
                ' checked against DataLength here.
                If Rsp.DataLength >= 2 Then
                    Dim Tmp As TagEvent
                    Dim Offset As Integer
                    ' Offset is the shared read cursor for every Parse call below, which consume
                    ' the reply in order.
                    Offset = 0

                    ' The first field says whether the reader's event buffer is now empty, so a
                    ' caller can keep polling until it is True.
                    BufferEmpty = Rsp.ParseBoolean(Offset)
                    ' The event count follows; a count of 0 skips the loop and returns True with
                    ' an empty list.
                    Dim NumberReturned As Integer = Rsp.ParseUInt16(Offset)
                    For n = 0 To NumberReturned - 1
                        Tmp = New TagEvent
                        ' Each event starts with an event number and a further byte, both read
                        ' only to move the cursor and then discarded.
                        Dim EventNum As UInt16 = Rsp.ParseUInt16(Offset)
                        Dim ZeroByte As Byte = Rsp.ParseUInt8(Offset)
                        Tmp.EventType = CType(Rsp.ParseUInt8(Offset), TagEventType)
                        ' The timestamp is a 48-bit value, so the common event header is 2 + 1 + 1
                        ' + 6 = 10 bytes.
                        Tmp.TimeStamp = Rsp.ParseUInt48(Offset)
                        ' Only these four event types carry tag fields; any other type is added
                        ' with only its type and timestamp set.
                        Select Case Tmp.EventType
                            Case TagEventType.NewTagFound, TagEventType.TagRead, TagEventType.TagRemoved, TagEventType.TagWriteComplete
                                Tmp.Channel = Rsp.ParseUInt8(Offset)
                                Tmp.TagType = CType(Rsp.ParseUInt8(Offset), TagType)
                                ' Antenna gain is read to keep the cursor aligned but is not
                                ' stored.
                                Dim AntennaGain As Byte = Rsp.ParseUInt8(Offset)
                                Tmp.TagSignal = Rsp.ParseUInt8(Offset)
                                ' The ISO15693 block methods decode this field: high byte is the
                                ' error class, low byte the ISO15693 error id.
                                Tmp.TagInfo = Rsp.ParseUInt16(Offset)
                                ' Tag data is length-prefixed, so a NewTagFound event with 8 data
                                ' bytes occupies 10 + 8 + 8 = 26 bytes in the reply.
                                Dim Length As UInt16 = Rsp.ParseUInt16(Offset)
                                Tmp.SetTagData(Rsp.ParseBytes(Offset, Length))
                        End Select
                        ' Every parsed event is added in reply order, which the ISO15693 methods
                        ' rely on when they take element 0.
                        TagEvents.Add(Tmp)
                    Next
                    EventsPoll = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If


        End Function


        '************************************************************************************************
        '******************************* Continuous Read Commands ***************************************
        '************************************************************************************************

        Public Function ReadGetSupportedModeMask(ByRef ReadSupportedMask As ReadModeMask) As Boolean

            ' Reads the read modes the reader supports as a UInt16 cast to ReadModeMask; exactly 2
            ' bytes are required.
            Dim Cmd As L400Command

            ReadGetSupportedModeMask = False
            ReadSupportedMask = Nothing
            Cmd = New L400Command(CommandId.READ_GET_SUPPORTED_MODE_MASK, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 2 Then
                    ReadSupportedMask = CType(Rsp.GetUInt16(0), ReadModeMask)
                    ReadGetSupportedModeMask = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ReadGetModeMask(ByRef ReadMode As ReadModeMask) As Boolean

            ' Reads the active read-mode mask, using the same 2-byte UInt16 layout as the
            ' supported-mode query.
            Dim Cmd As L400Command

            ReadGetModeMask = False
            ReadMode = Nothing
            Cmd = New L400Command(CommandId.READ_GET_MODE_MASK, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 2 Then
                    ReadMode = CType(Rsp.GetUInt16(0), ReadModeMask)
                    ReadGetModeMask = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ReadSetModeMask(ByVal ReadMode As ReadModeMask) As Boolean

            Dim Cmd As L400Command

            ReadSetModeMask = False
            Cmd = New L400Command(CommandId.READ_SET_MODE_MASK)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            ' The mask is narrowed to UInt16 to match the width the getters read back.
            Cmd.AppendData(CType(ReadMode, UInt16))
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    ReadSetModeMask = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ReadGetModeParam(ByVal ReadMode As ReadModeMask, ByVal ParamId As Byte, ByRef ParamValue As UInt16) As Boolean
            ' A parameter is addressed by read mode (as UInt16) and parameter id; the value comes
            ' back as one UInt16, 0 on failure.
            Dim Cmd As L400Command

            ReadGetModeParam = False
            ParamValue = Nothing
            Cmd = New L400Command(CommandId.READ_GET_MODE_PARAM)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(CType(ReadMode, UInt16))
            Cmd.AppendData(ParamId)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 2 Then
                    ParamValue = Rsp.GetUInt16(0)
                    ReadGetModeParam = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ReadSetModeParam(ByVal ReadMode As ReadModeMask, ByVal ParamId As Byte, ByVal ParamValue As UInt16) As Boolean

            Dim Cmd As L400Command

            ' Same addressing as ReadGetModeParam, with the UInt16 value appended last.
            ReadSetModeParam = False
            Cmd = New L400Command(CommandId.READ_SET_MODE_PARAM)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(CType(ReadMode, UInt16))
            Cmd.AppendData(ParamId)
            Cmd.AppendData(ParamValue)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    ReadSetModeParam = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ReadStart() As Boolean

            ' Starts continuous reading on subsystem 0; results are then collected through
            ' EventsPoll.
            Dim Cmd As L400Command

            ReadStart = False
            Cmd = New L400Command(CommandId.READ_START, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    ReadStart = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ReadStop() As Boolean
            ' Stops continuous reading on subsystem 0; success requires an empty acknowledgement.
            Dim Cmd As L400Command

            ReadStop = False
            Cmd = New L400Command(CommandId.READ_STOP, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    ReadStop = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ReadIsReading(ByRef Value As Boolean) As Boolean
            Dim Cmd As L400Command

            ' Unlike RFIsOn, Value is not preset, so on failure the caller's variable keeps its
            ' earlier value.
            ReadIsReading = False
            Cmd = New L400Command(CommandId.READ_IS_READING, L400_RADIO_SUBSYSTEM_ID)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 1 Then
                    Value = Rsp.GetBoolean(0)
                    ReadIsReading = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        '************************************************************************************************
        '*********************************** ISO15693 functions *****************************************
        '************************************************************************************************

        Public Function ISO15693CmdExec(ByVal WriteCommand As Boolean, ByVal RawCommand As Byte(), ByVal RxLength As UInt16) As Boolean

            ' Sends a raw ISO15693 command with a write flag and an expected receive length;
            ' unlike the block methods it does not poll events afterwards and returns True on the
            ' empty acknowledgement alone.
            Dim Cmd As L400Command

            ISO15693CmdExec = False
            Cmd = New L400Command(CommandId.ISO15693_CMD_EXEC)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(WriteCommand)
            Cmd.AppendData(RawCommand)
            Cmd.AppendData(RxLength)
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    ISO15693CmdExec = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ISO15693WriteTagBuffer(ByVal FirstBlock As Byte, ByVal NumBlocks As Integer, ByVal BlockData As Byte(), Optional ByVal TagUID As Byte() = Nothing) As Boolean

            Dim TotalBytes As Integer
            Dim ByteOffset As Integer
            Dim Block() As Byte

            ' Checked up front because the loop below calls ISO15693WriteSingleBlock repeatedly
            ' and would otherwise throw from TxCmdRxRsp partway through.
            If Not IsConnected Then Throw New InvalidOperationException("Reader is Not Connected")
            ' Blocks are 4 bytes here, so NumBlocks 3 gives TotalBytes 12.
            TotalBytes = NumBlocks * 4
            ' ReDim Preserve resizes the local parameter to exactly TotalBytes, truncating extra
            ' bytes or padding with zeros; a 10-byte buffer with NumBlocks 3 becomes 12 bytes
            ' ending in two zeros, and the caller's array is not changed.
            ReDim Preserve BlockData(TotalBytes - 1)
            ByteOffset = 0
            ' One 4-byte buffer is reused for every block, refilled by Array.Copy before each
            ' write.
            Block = New Byte(3) {}
            ' The Byte loop counter never passes block 63, whatever NumBlocks says.
            For BlockOffset As Byte = FirstBlock To 63
                Array.Copy(BlockData, ByteOffset, Block, 0, 4)
                ByteOffset += 4
                ' Stops at the first failing block; blocks written before it stay written, and
                ' mError and mISOError describe the failing block.
                If Not ISO15693WriteSingleBlock(BlockOffset, Block, TagUID) Then Return False
                ' Ends after the last requested block: FirstBlock 10 with NumBlocks 3 writes
                ' blocks 10, 11 and 12, after which ByteOffset reaches 12.
                If ByteOffset >= TotalBytes Then Exit For
            Next

            ' Reached after the last requested block or after block 63, whichever comes first.
            Return True

        End Function

        Public Function ISO15693WriteSingleBlock(ByVal BlockToWrite As Byte, ByVal Data As Byte(), Optional ByVal TagUID As Byte() = Nothing) As Boolean


            Dim Cmd As L400Command

            ISO15693WriteSingleBlock = False
            ' A UID, when given, must be exactly 8 bytes; Nothing selects unaddressed mode.
            If TagUID IsNot Nothing AndAlso TagUID.Length <> 8 Then Throw New ArgumentNullException("TagUID", "TagUID Length Must be 8")
            Cmd = New L400Command(CommandId.ISO15693_WRITE_SINGLE_BLOCK)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(BlockToWrite)
            ' The address-mode byte tells the reader whether a UID follows; IIf returns Object,
            ' hence the CType to Byte.
            Cmd.AppendData(CType(IIf(TagUID Is Nothing, AddressMode.NoAddressing, AddressMode.AddressedCommand), Byte))
            ' UID bytes are inserted between the mode byte and the data only in addressed mode.
            If TagUID IsNot Nothing Then Cmd.AppendData(TagUID)
            ' Data is appended as given; its length is not checked here.
            Cmd.AppendData(Data)

            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' The empty acknowledgement only means the reader accepted the command; the tag's
                ' own outcome arrives as an event fetched next.
                If Rsp.DataLength = 0 Then
                    Dim TagEvents As New List(Of TagEvent)
                    ' EventsPoll replaces the list and overwrites mError with its own exchange
                    ' result; the literal False only fills its ByRef flag, whose result is
                    ' discarded.
                    If EventsPoll(TagEvents, False) AndAlso TagEvents.Count > 0 Then
                        Dim TmpEvent As TagEvent

                        ' Only the first event is examined; any further events returned by the
                        ' same poll are dropped.
                        TmpEvent = TagEvents(0)
                        If TmpEvent.EventType = TagEventType.TagRead Then
                            ' Preset to ISO15693Error and set back to OKAY only when the tag
                            ' reports no error.
                            mError = StatusCodes.ISO15693Error
                            ' The high byte of TagInfo is the error class: &H0100 gives class 1
                            ' and a False result, while &H0012 gives class 0 with ISO15693 error
                            ' id &H12 in the low byte.
                            Dim ErrorType As UInt16 = TmpEvent.TagInfo >> 8
                            Select Case ErrorType
                                Case 0
                                    'This is a pure ISO15693 error
                                    mISOError = CType(CType(TmpEvent.TagInfo And &HFF, Byte), ISO15693.ErrorId)
                                    If mISOError = ISO15693.ErrorId.NoError Then
                                        mError = StatusCodes.OKAY
                                        ISO15693WriteSingleBlock = True
                                    End If
                                ' Classes 1, 2, 3 and any other non-zero value all yield False
                                ' without updating mISOError.
                                Case 1
                                    ISO15693WriteSingleBlock = False
                                Case 2
                                    ISO15693WriteSingleBlock = False
                                Case 3
                                    ISO15693WriteSingleBlock = False

                                Case Else
                                    ISO15693WriteSingleBlock = False
                            End Select

                        End If

                    End If

                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ISO15693WriteMultipleBlocks(ByVal FirstBlock As Byte, ByVal NumberOfBlocks As Byte, ByVal Data As Byte(), Optional ByVal TagUID As Byte() = Nothing) As Boolean

            ' Writes several blocks in one command instead of one exchange per block.
            Dim Cmd As L400Command

            ISO15693WriteMultipleBlocks = False
            ' Same 8-byte UID rule as the single-block write.
            If TagUID IsNot Nothing AndAlso TagUID.Length <> 8 Then Throw New ArgumentNullException("TagUID", "TagUID Length Must be 8")
            Cmd = New L400Command(CommandId.ISO15693_WRITE_MULTIPLE_BLOCKS)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(FirstBlock)
            ' The block count sits between the first block and the address-mode byte; the data
            ' follows the optional UID.
            Cmd.AppendData(NumberOfBlocks)
            Cmd.AppendData(CType(IIf(TagUID Is Nothing, AddressMode.NoAddressing, AddressMode.AddressedCommand), Byte))
            If TagUID IsNot Nothing Then Cmd.AppendData(TagUID)
            Cmd.AppendData(Data)

            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    Dim TagEvents As New List(Of TagEvent)
                    If EventsPoll(TagEvents, False) AndAlso TagEvents.Count > 0 Then
                        Dim TmpEvent As TagEvent

                        TmpEvent = TagEvents(0)
                        ' This method leaves mError as the exchanges set it; the tag's outcome is
                        ' visible only through the return value and mISOError.
                        If TmpEvent.EventType = TagEventType.TagRead Then
                            ' Same decoding as the single-block write: class in the high byte,
                            ' ISO15693 error id in the low byte when the class is 0.
                            Dim ErrorType As UInt16 = TmpEvent.TagInfo >> 8
                            Select Case ErrorType
                                Case 0
                                    'This is a pure ISO15693 error
                                    mISOError = CType(CType(TmpEvent.TagInfo And &HFF, Byte), ISO15693.ErrorId)
                                    If mISOError = ISO15693.ErrorId.NoError Then
                                        ISO15693WriteMultipleBlocks = True

                                    Else
                                        ISO15693WriteMultipleBlocks = False
                                    End If
                                Case 1
                                    ISO15693WriteMultipleBlocks = False
                                Case 2
                                    ISO15693WriteMultipleBlocks = False
                                Case 3
                                    ISO15693WriteMultipleBlocks = False

                                Case Else
                                    ISO15693WriteMultipleBlocks = False
                            End Select

                        End If

                    End If

                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function ISO15693ReadMultipleBlocks(ByVal FirstBlock As Byte, ByVal NumberOfBlocks As Byte, ByRef Data As Byte(), Optional ByVal TagUID As Byte() = Nothing) As Boolean

            ' Reads several blocks, returning their bytes through the ByRef Data array.
            Dim Cmd As L400Command

            ISO15693ReadMultipleBlocks = False
            If TagUID IsNot Nothing AndAlso TagUID.Length <> 8 Then Throw New ArgumentNullException("TagUID", "TagUID Length Must be 8")
            Cmd = New L400Command(CommandId.ISO15693_READ_MULTIPLE_BLOCKS)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            Cmd.AppendData(FirstBlock)
            Cmd.AppendData(NumberOfBlocks)
            Cmd.AppendData(CType(IIf(TagUID Is Nothing, AddressMode.NoAddressing, AddressMode.AddressedCommand), Byte))
            If TagUID IsNot Nothing Then Cmd.AppendData(TagUID)
            ' A trailing False closes the payload after the optional UID.
            Cmd.AppendData(False)

            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    Dim TagEvents As New List(Of TagEvent)
                    If EventsPoll(TagEvents, False) AndAlso TagEvents.Count > 0 Then
                        Dim TmpEvent As TagEvent

                        TmpEvent = TagEvents(0)
                        If TmpEvent.EventType = TagEventType.TagRead Then
                            ' Same class and error-id decoding as the write methods; mError is
                            ' left as the exchanges set it.
                            Dim ErrorType As UInt16 = TmpEvent.TagInfo >> 8
                            Select Case ErrorType
                                Case 0
                                    'This is a pure ISO15693 error
                                    mISOError = CType(CType(TmpEvent.TagInfo And &HFF, Byte), ISO15693.ErrorId)
                                    If mISOError = ISO15693.ErrorId.NoError Then
                                        ' Data is filled only on this path; on every failure path
                                        ' the caller's array is left unchanged.
                                        TmpEvent.GetTagData(Data)
                                        ISO15693ReadMultipleBlocks = True
                                    Else
                                        ISO15693ReadMultipleBlocks = False
                                    End If
                                Case 1
                                    ISO15693ReadMultipleBlocks = False
                                Case 2
                                    ISO15693ReadMultipleBlocks = False
                                Case 3
                                    ISO15693ReadMultipleBlocks = False

                                Case Else
                                    ISO15693ReadMultipleBlocks = False
                            End Select

                        End If

                    End If

                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        Public Function SLIWriteEAS(ByVal UID As UInt64, ByVal EASState As Boolean) As Boolean
            ' Addressed form: passes the 64-bit UID and selects addressed mode.
            Return SLIWriteEAS(UID, EASState, True)
        End Function

        Public Function SLIWriteEAS(ByVal EASState As Boolean) As Boolean
            ' Unaddressed form: the UID argument is a filler 0 that is never sent because WithUID
            ' is False.
            Return SLIWriteEAS(0, EASState, False)
        End Function

        Private Function SLIWriteEAS(ByVal UID As UInt64, ByVal EASState As Boolean, ByVal WithUID As Boolean) As Boolean

            Dim Cmd As L400Command

            SLIWriteEAS = False
            Cmd = New L400Command(CommandId.SLI_WRITE_EAS)
            Cmd.AppendData(L400_RADIO_SUBSYSTEM_ID)
            ' The EAS state goes before the address mode, unlike the block commands, where block
            ' numbers precede it.
            Cmd.AppendData(EASState)
            If WithUID Then
                Cmd.AppendData(CType(AddressMode.AddressedCommand, Byte))
                ' The UID is appended as a UInt64, not as the 8-byte array the block methods take;
                ' its byte layout comes from the AppendData overload.
                Cmd.AppendData(UID)
            Else
                Cmd.AppendData(CType(AddressMode.NoAddressing, Byte))
            End If
            Dim Rsp As L400Response = Nothing
            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.DataLength = 0 Then
                    SLIWriteEAS = True
                Else
                    mError = StatusCodes.InvalidReplyLength
                End If
            End If

        End Function

        ' Command failed. Get the error message
#Region "Error Codes"
        ''' <summary>
        ''' Maps a status code to user text; LastStatusMessage calls it with mError.
        ''' </summary>
        Private Function ErrorMsg(ByVal ErrorNum As StatusCodes) As String

            Select Case ErrorNum
                Case StatusCodes.OKAY
                    Return "Success"
                Case StatusCodes.COMMNOTACTIVE
                    Return "Timed Out. No Response From Reader."
                Case StatusCodes.COMMBUFFEREMPTY
                    Return "Unable To Communicate with the Reader. Check Power as Well as all Cables."
                Case StatusCodes.COMMFAILEDCRC
                    Return "Unexpected or Invalid Response"
                Case StatusCodes.COMMREADERERROR
                    Return "General Reader System Error"
                Case StatusCodes.COMMPORTERROR
                    Return "Cannot Execute Command... COM Port Error"
                Case StatusCodes.COMMINVPAR
                    Return "Invalid Command Parameter!"
                Case StatusCodes.ISO15693Error
                    ' Reads mISOError at call time, so the text reflects the latest ISO15693
                    ' result.
                    Return "ISO15693 Error : " & ISO15693.ErrorIdToString(mISOError)
                ' Codes from &H8000 to &HFFFF are rendered by Misc.ErrorIdToString as UInt16
                ' values; &H8001, for example, gets its text there instead of a fixed string here.
                Case &H8000 To &HFFFF
                    Return Misc.ErrorIdToString(CType(ErrorNum, UInt16))
                Case Else
                    ' Any other code is shown by its numeric value.
                    Return "Unknown Error Code: " & ErrorNum
            End Select

        End Function
#End Region

        '******************************************************************************************
        '********************************** Private Functions *************************************
        '******************************************************************************************

        Private Function TxCmdRxRsp(ByVal Cmd As L400Command, ByRef Rsp As L400Response) As Boolean
            ' A closed link is reported by exception, not through mError, and is checked before
            ' mError or Rsp is touched.
            If Not mStxNG.IsConnected Then Throw New InvalidOperationException("Reader is Not Connected")
            TxCmdRxRsp = False
            ' Cleared so the caller never parses a reply left from an earlier exchange when this
            ' call fails.
            Rsp = Nothing

            Try
                DebugPrintL400Payload("Tx", Cmd)
                ' A failed send is recorded as COMMBUFFEREMPTY and logged with the command name.
                If mStxNG.TxCommand(Cmd) Then
                    ' Waits up to CMD_RESPONSE_TIME_OUT ms; a Nothing result from
                    ' L400Response.TryCreate is recorded as COMMNOTACTIVE and logged as a
                    ' time-out.
                    Rsp = L400Response.TryCreate(mStxNG.RxResponse(CMD_RESPONSE_TIME_OUT))
                    If Rsp IsNot Nothing Then
                        DebugPrintL400Payload("Rx", Rsp)
                        ' An error reply stores the reader's error id directly in mError, which
                        ' ErrorMsg later renders.
                        If Not Rsp.IsError Then
                            ' A normal reply must echo the command's payload id; a mismatch
                            ' records UnexpectedReply and returns False even though Rsp is set.
                            If Rsp.ErrId = Cmd.PayloadId Then
                                ' OKAY is set here, before the caller's length check, which may
                                ' still replace it with InvalidReplyLength.
                                mError = StatusCodes.OKAY
                                TxCmdRxRsp = True
                            Else
                                mError = StatusCodes.UnexpectedReply
                            End If
                        Else
                            ' The reader's id is cast without checking that StatusCodes defines
                            ' it, so unknown values fall through to the range or numeric cases in
                            ' ErrorMsg.
                            mError = CType(Rsp.ErrId, StatusCodes)
                        End If
                    Else
                        mError = StatusCodes.COMMNOTACTIVE
                        AppLogger.LogMsg(LogLevel.Warning, "L400Comm.TxCmdRxRsp: Command {0} Timed Out", Misc.CommandIdToString(Cmd.CmdId))
                    End If
                Else
                    mError = StatusCodes.COMMBUFFEREMPTY
                    AppLogger.LogMsg(LogLevel.Warning, "L400Comm.TxCmdRxRsp: Command {0} Failed Tx", Misc.CommandIdToString(Cmd.CmdId))
                End If
            Catch ex As Exception
                ' Any exception during the exchange is logged and the function returns False
                ' without changing mError, so LastStatusCode still shows an earlier status.
                AppLogger.LogMsg(LogLevel.Error, "Exception in L400Comm.TxCmdRxRsp: {0}", ex.Message)
            End Try

        End Function

        Private Shared Sub DebugPrintL400Payload(ByVal Label As String, ByVal Payload As StxNGPayload)
        End Sub

    End Class

End Namespace
