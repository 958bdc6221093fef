Namespace S002

  ''' <summary>
  ''' Reader command ids, 00h-7Fh (the frame id of a NOTADDRESSED command frame). A reply echoes
  ''' the id, or carries an ErrorId from 80h up.
  ''' </summary>
  Public Enum CommandId As Byte
    GetReaderType = &H1
    S00xGetVersion = &H2
    ReaderReset = &H3
    TurnRFOn = &H4
    TurnRFOff = &H5
    ScanRF = &H6
    SetTagType = &H7
    IO = &H8
    StandaloneMode = &H9
    C210ReadTagId = &H10
    C240ReadTagId = &H20
    C240ReadBlock = &H21
    C240WriteBlock = &H22
    C240EnterPassword = &H23
    ISOAlikeWritingTiming = &H30
    ISOCmdExec = &H31
    C270ReadBlocks = &H40
    C270Select = &H41
    C270WriteBlock = &H42
    C270Refresh = &H43
    C270ResetQuiet = &H44
    C270Halt = &H45

  End Enum

  ''' <summary>
  ''' Reader error ids, the values S002Support.ErrorIdToString lists.
  ''' </summary>
  Public Enum ErrorId As Byte
    UNKNOWN_TAG = &H80
    FORBIDDEN_CHIP_NUMBER_OF_PAGE = &H81
    FORBIDDEN_CHIP_NUMBER_OF_PAGE_BLOCK = &H82
    FORBIDDEN_CHIP_PAGE_ORIGIN_AND_NUMBER_OF_PAGE = &H83
    INVALID_PASSWORD = &H85
    INCORRECT_CHIP_CONFIGURATION = &H86
    SYNC_TIME_OUT = &H87
    RF_IS_NOT_ON = &H88
    STANDALONE_MODE_COMMAND_SETTING_ERROR = &H8A
    STANDALONE_MODE_IO_SETTING_ERROR = &H8B
    COMMAND_FAILED_DUE_TO_FAULTY_EEPROM = &H8C
    RF_IN_LOW_POWER = &H8D
    COMMAND_NOT_ALLOWED_IN_NETWORK_CONFIG = &H8E
    NO_CHIPS_TO_SCAN = &H8F
    NO_PINS_ALLOCATED = &H96
    UNKNOWN_COMMAND = &HA0
    INVALID_SET_UP = &HA2
    COMMAND_IMPOSSIBLE_IN_TRIGGER_MODE = &HA3
    INCORRECT_NUM_OF_DATA = &HA4
    NO_LED_CONTROL_OPERANT = &HAB
    EEPROM_FAILURE = &HAF
    C220_INVALID_MEMORY_SIZE_BIT = &HC0
    C210_NO_TAG = &HC1
    C210_NO_CHECK_ZONE = &HC2
    C210_CHECK_ZONE = &HC3
    C210_NO_CHIP_IN_FIELD = &HC4
    C210_CAN_NOT_READ_CHIP = &HC5
    C210_FRAME_DISAPPEARS = &HC6
    C210_INCORRECT_PASSWORD = &HC7
    C210_ERROR_IN_CHECKING_WRITE = &HC8
    C210_IMPOSSIBLE_TO_WRITE_BLOCK_7_PAGE_3 = &HC9
    C210_CHIP_IN_LOCKED_ACCESS = &HCA
    C210_TEMP_INHIB = &HCB
    COLLISION = &HCC
    C210_IMPOSSIBLE_TO_READ_AFTER_WRITE = &HCD
    ID_LOCATION_FORBIDDEN = &HCE
    TIT_COMMAND_UNAVAILABLE = &HD0
    TIT_BLOCK_CAN_NOT_BE_ACCESSED = &HD1
    TIT_BLOCK_IS_WRFORBI_PROTECTED = &HD2
    TIT_ERROR_DURING_LOCK = &HD3
    TOO_MANY_C220_CHIP_IN_FIELD = &HE0
    FAILED_SECURITY_CHECK = &HE3
    NO_ACCESS_RIGHT = &HFA
    CLEAR_ACCESS_RIGHT = &HFB
    WRONG_NUMBER_OF_PAGE = &HFC

  End Enum

  ''' <summary>
  ''' Reader family, byte 3 of the GetReaderType reply.
  ''' </summary>
  Public Enum S00xReader As Byte
    S001 = 1
    S002 = 2
    S003 = 3

  End Enum

  ''' <summary>
  ''' C240 password slot; the command byte is the slot plus 8.
  ''' </summary>
  Public Enum C240Password As Byte
    Password0 = 0
    Password1 = 1

  End Enum

  Public Enum C270ReadType As Byte
    UnselectedRW = 1
    SelectedRW = 2

  End Enum

  ''' <summary>
  ''' C270Refresh takes an action but sends none yet.
  ''' </summary>
  Public Enum C270RefreshAction As Byte
    None = 0

  End Enum

  ''' <summary>
  ''' First byte of a StandaloneMode command: which setting is written or read.
  ''' </summary>
  Public Enum StandaloneModeParameter As Byte
    CommandSetting = 1
    IOSetting = 2

  End Enum

  ''' <summary>
  ''' Reader request byte in front of an ISO 15693 command. A plain request uses the air protocol
  ''' of its ISO flags; UseSavedAirProtocol uses the reader's stored one; AlikeWritingRequest uses
  ''' the ISOSetAlikeWritingRequestTimings timings of a write or lock.
  ''' </summary>
  <Flags()>
  Public Enum S002ISO15693RequestType As Byte
    ISO15693Request = &H0
    UseSavedAirProtocol = &H1
    AlikeWritingRequest = &H2

  End Enum

  ''' <summary>
  ''' Reader status in the low nibble of the first byte of each ISO reply record.
  ''' </summary>
  Public Enum S002ISO15693Errors As Byte
    NoError = &H0
    NoTagWasRead = &H1
    ChipCollision = &H2
    BadFraming = &H4
    BadCRC = &H8
    UASIBufferFull = &HF

  End Enum

End Namespace
