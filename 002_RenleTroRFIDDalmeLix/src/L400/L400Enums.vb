Namespace L400

    ''' <summary>
    ''' Payload ids of the L400 commands, 0000h-7FFFh (see L400Command.CmdId). The high byte groups
    ''' the commands by subsystem. LCD_BACKLIGHT and LCD_MODE serve both get and set: a request
    ''' without data reads, one with data sets.
    ''' </summary>
    Public Enum CommandId As UInt16
        ' System
        SYSTEM_GET_INFORMATION = &H101
        SYSTEM_SET_INFORMATION = &H102
        SPEED_BENCH = &H103
        LOOP_BACK = &H104
        REBOOT = &H105

        ' Host interfaces
        SERIAL_GET_CONFIG = &H201
        SERIAL_SET_CONFIG = &H202
        SERIAL_GET_STATUS = &H203
        USB_GET_STATUS = &H301
        ETHERNET_GET_CONFIG = &H401
        ETHERNET_SET_CONFIG = &H402
        ETHERNET_GET_STATUS = &H403
        HEARTBEAT_GET_CONFIG = &H501
        HEARTBEAT_SET_CONFIG = &H502
        STXNG_GET_CONFIG = &H601
        STXNG_SET_CONFIG = &H602
        STXNG_GET_STATUS = &H603

        ' Front panel and clock
        LCD_BACKLIGHT = &H701
        LCD_MODE = &H702
        LCD_DISPLAY_MESSAGE = &H703
        KEYPAD_READ = &H704
        RTC_GET_CONFIG = &H801
        RTC_SET_CONFIG = &H802

        ' Passwords
        PWD_CHECK_GET_CONFIG = &H901
        PWD_CHECK_SET_CONFIG = &H902
        PWD_CHECK_GET_STATUS = &H903
        PWD_SET = &H904
        PWD_LOGIN = &H905
        PWD_LOGOUT = &H906

        ' Radio subsystem (the data starts with the subsystem byte)
        RADIO_GET_COUNT = &H1001
        RADIO_GET_INFO = &H1002
        RADIO_SAVE_CONFIG = &H1003
        RADIO_LOAD_CONFIG = &H1004
        RADIO_LOAD_FACTORY_CONFIG = &H1005
        CHANNEL_GET_STATUS = &H1006
        RF_GET_CONFIG = &H1101
        RF_SET_CONFIG = &H1102
        RF_TURN_ON = &H1103
        RF_TURN_OFF = &H1104
        RF_IS_ON = &H1105
        MUX_CLEAR_PATTERNS = &H1201
        MUX_GET_NUM_PATTERNS = &H1202
        MUX_GET_PATTERN = &H1203
        MUX_ADD_PATTERN = &H1204
        TAG_GET_PARAM = &H1301
        TAG_SET_PARAM = &H1302
        EVENT_GET_SUPPORTED_MASK = &H1401
        EVENT_GET_MASK = &H1402
        EVENT_SET_MASK = &H1403
        EVENTS_POLL = &H1404
        READ_GET_SUPPORTED_MODE_MASK = &H1501
        READ_GET_MODE_MASK = &H1502
        READ_SET_MODE_MASK = &H1503
        READ_GET_MODE_PARAM = &H1504
        READ_SET_MODE_PARAM = &H1505
        READ_START = &H1506
        READ_STOP = &H1507
        READ_IS_READING = &H1508
        ISO15693_CMD_EXEC = &H1601
        ISO15693_WRITE_SINGLE_BLOCK = &H1602
        ISO15693_WRITE_MULTIPLE_BLOCKS = &H1603
        ISO15693_READ_MULTIPLE_BLOCKS = &H1604
        SLI_WRITE_EAS = &H1605
    End Enum

    ''' <summary>
    ''' Error ids sent by the reader in place of the command id, 8000h and up (see
    ''' L400Response.IsError). The groups follow Misc.ErrorIdToString.
    ''' </summary>
    Public Enum ErrorId As UInt16
        UnknownCommand = &H8000
        WrongNumberOfParameters = &H8001
        CommandParameterOutOfRange = &H8002
        CommandNotExecutableInContext = &H8003
        AccessDenied = &H8004
        WrongPassword = &H8005
        RadioSubsystemStopped = &H8006
        RadioSubsystemIsBusy = &H8007
        TooManyParameters = &H8008
        RadioSubsystemTimeout = &H8009
        UnknownRadioSubsystem = &H800A
        ErrorWritingReadingNVRAM = &H800B
        FrontEndError0 = &H800C
        FrontEndError1 = &H800D
        FrontEndError2 = &H800E

        ' Emitting Commands
        NoEventSelected = &H8100
        TagNewSortingDepth = &H8101
        TagInOutSortingDepth = &H8102
        RFFieldIsOFF = &H8103
        CanNotReceiveEmittingChannel = &H8104
        TagNotSupported = &H8105
        RFSynchronizationClockLost = &H8106

        ' Multiplexer Commands
        MultiplexerIsEmpty = &H8200
        MultiplexerIsFull = &H8201
        TooManyReceivers = &H8202
        TooManyEmitters = &H8203

        ' Special Commands
        FirmwareUpgradeError0 = &H8F00
        FirmwareUpgradeError1 = &H8F01
        FirmwareUpgradeError2 = &H8F02
        FirmwareUpgradeError3 = &H8F03
    End Enum

    ''' <summary>
    ''' L400Comm's status codes. A reader error id (8000h-FFFFh) is stored here as it is.
    ''' Link failures are negative, and L400Control shuts down on a negative code during init;
    ''' a timeout or a bad reply is positive, so init is retried.
    ''' </summary>
    Public Enum StatusCodes As Integer
        OKAY = 0
        COMMPORTERROR = -1
        COMMBUFFEREMPTY = -2
        COMMFAILEDCRC = -3
        COMMINVPAR = -7
        COMMREADERERROR = -8
        COMMNOTACTIVE = 1
        ISO15693Error = 2
        InvalidReplyLength = 3
        UnexpectedReply = 4
    End Enum

    ''' <summary>
    ''' The event type byte of an EVENTS_POLL event.
    ''' </summary>
    Public Enum TagEventType As Byte
        NewTagFound = 1
        TagRead = 2
        TagRemoved = 3
        TagWriteComplete = 4
    End Enum

    ''' <summary>
    ''' Events the reader queues for EVENTS_POLL, 32 bits on the wire.
    ''' </summary>
    <Flags()> Public Enum TagEventMask As UInt32
        TagNew = &H1
    End Enum

    ''' <summary>
    ''' Continuous read modes, 16 bits on the wire.
    ''' </summary>
    <Flags()> Public Enum ReadModeMask As UInt16
        None = 0
        Multiplexer = &H1
    End Enum

    Public Enum BaudRates As Byte
        BAUD_9600 = 0
        BAUD_19200 = 1
        BAUD_38400 = 2
        BAUD_57600 = 3
        BAUD_115200 = 4
    End Enum

    Public Enum LCDMode As Byte
        OFF = 0
        UserMessage = 1
    End Enum

    Public Enum LCDLine As Byte
        FirstLine = 1
        SecondLine = 2
    End Enum

    Public Enum AccessLevel As Byte
        Anonymous = 0
        User = 1
        Administrator = 2
    End Enum

    ''' <summary>
    ''' The mode byte of the ISO15693 block commands; an addressed command carries the 8-byte UID
    ''' after it. SLIWriteEAS sends the same values.
    ''' </summary>
    Public Enum AddressMode As Byte
        NoAddressing = 0
        AddressedCommand = 2
    End Enum

End Namespace
