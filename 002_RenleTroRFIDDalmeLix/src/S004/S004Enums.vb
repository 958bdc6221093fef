Namespace S004

    ''' <summary>
    ''' Reader command ids, 00h-7Fh (the frame id of a FASTMODE command frame). S004Support names
    ''' the ones S004Comm sends.
    ''' </summary>
    Public Enum CommandId As Byte
        GetReaderInfo = &H2
        ResetReader = &H3
        RFOn = &H4
        RFOff = &H5
        DetectChip = &H7
        ISOCmdExec = &H31

    End Enum

    ''' <summary>
    ''' Reader error ids, from 80h up. The values are those of the S002 and Px readers for the same
    ''' messages.
    ''' </summary>
    Public Enum ErrorId As Byte
        UnknownTag = &H80
        ReaderBufferFull = &H81
        InvalidNumberOfPagesOrBlocks = &H82
        IncorrectChipConfiguration = &H86
        RfNotOn = &H88
        UnstableReceiver = &H89
        UnknownCommand = &HA0
        IncorrectNumberOfData = &HA4
        EepromFailure = &HAF
        NoChipFound = &HC4
        CannotReadChip = &HC5
        IncorrectPassword = &HC7
        WriteError = &HC8
        LockedAccess = &HCA
        Collision = &HCC
        ImpossibleReadAfterWrite = &HCD

    End Enum

    ''' <summary>
    ''' DetectChip parameter: DoNotReadID answers with the tag type byte alone, ReadID adds the
    ''' tag's id after it.
    ''' </summary>
    Public Enum DetectionMode As Byte
        DoNotReadID = &H0
        ReadID = &H1

    End Enum

    ''' <summary>
    ''' Reader request byte in front of an ISO 15693 command: wait for the tag's reply, and allow
    ''' the longer time of a write or lock.
    ''' </summary>
    <Flags()>
    Public Enum S004ISO15693CommandFlags As Byte
        WaitReply = &H1
        WriteRequest = &H2

    End Enum

End Namespace
