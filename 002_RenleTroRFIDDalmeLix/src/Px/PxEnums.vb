Namespace Px

    ''' <summary>
    ''' Reader command ids, 00h-7Fh (the frame id of a NOTADDRESSED command frame).
    ''' </summary>
    Public Enum CommandId As Byte
        BUS_ID = &H2
        RESET_READER = &H3
        RF_ON = &H4
        RF_OFF = &H5
        DETECT_CHIP = &H7
        IO = &H8
        STANDALONE_SETTINGS = &H9
        RF_POWER = &HA
        C240_READ = &H21
        C240_WRITE = &H22
        C240_PASSWORD = &H23
        ISO15693 = &H31
        C270_INVENTORY = &H46

    End Enum

    ''' <summary>
    ''' Reader error ids, from 80h up, with the values PxComm.ErrorMsg gives the same messages.
    ''' </summary>
    Public Enum ErrorId As Byte
        UnknownTag = &H80
        ReadBufferFull = &H81
        InvalidNumberOfPages = &H82
        IncompatibleNumberOfPages = &H83
        InvalidPassword = &H85
        IncorrectChipConfiguration = &H86
        SynchronizationTimeOut = &H87
        RFIsNotOn = &H88
        UnstableReader = &H89
        StandaloneModeCommandSettingError = &H8A
        StandaloneModeIOSettingError = &H8B
        EEPROMFaulty = &H8C
        RFIsInLowPower = &H8D
        NotAllowedInNetwork = &H8E
        NoChipToScan = &H8F
        NoConverterValueAvailable = &H90
        C240PasswordNotSet = &H91
        NoPinsAlocated = &H96
        UnknownCommand = &HA0
        IncorrectSetup = &HA2
        ImpossibleInTriggerMode = &HA3
        IncorrectNumberOfData = &HA4
        MissingLEDControlOperandField = &HAB
        EEPROMFailure = &HAF
        NonValidTagATR = &HC0
        NoTagDetected = &HC1
        TwoToMilPeriodGTMax = &HC2
        TwoToMilPeriodLTMin = &HC3
        NoChipFoundInField = &HC4
        CanNotReadChip = &HC5
        FrameDisappeared = &HC6
        IncorrectPassword = &HC7
        WriteError = &HC8
        BadWriteC240 = &HC9
        LockedAccess = &HCA
        ErrorInTemporaryInhibition = &HCB
        Collision = &HCC
        WriteReadError = &HCD
        IncorrectLocation = &HCE
        TooManyC220 = &HE0
        FailedSecurityCheck = &HE3
        LoginFailed = &HFA
        ClearAccessRightsFailed = &HFB

    End Enum

    ''' <summary>
    ''' Local status codes kept in PxComm's mError, below zero so they never meet a reader error id.
    ''' </summary>
    Public Enum SRAD_ERROR As Integer
        NONE = 0
        COMMAND_TIMED_OUT = -1
        FAILED_TX = -2
        CMD_NOT_SUPPORTED_BY_READER = -5
        FRAME_DESYNCHRO = -9

    End Enum

    ''' <summary>
    ''' C240 password slot; the command byte is the slot plus 8.
    ''' </summary>
    Public Enum C240Password As Byte
        Password0 = 0
        Password1 = 1

    End Enum

    ''' <summary>
    ''' Reader request byte in front of an ISO 15693 command: wait for the tag's reply, and allow
    ''' the longer time of a write or lock.
    ''' </summary>
    <Flags()>
    Public Enum PxISO15693CommandFlags As Byte
        WaitReply = &H1
        WriteRequest = &H2

    End Enum

End Namespace
