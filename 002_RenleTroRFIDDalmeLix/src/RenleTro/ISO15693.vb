Namespace Global.RenleTro.RFID.ISO15693

    ''' <summary>
    ''' ISO/IEC 15693-3 command codes used by the readers. GetMultiBlockSecurityStatus is the same
    ''' command under the name the Px files use.
    ''' </summary>
    Public Enum CommandId As Byte
        Inventory = &H1
        ReadSingleBlock = &H20
        WriteSingleBlock = &H21
        LockBlock = &H22
        ReadMultipleBlocks = &H23
        WriteMultipleBlocks = &H24
        WriteAFI = &H27
        LockAFI = &H28
        WriteDSFID = &H29
        LockDSFID = &H2A
        GetSystemInfo = &H2B
        GetMultipleBlockSecurityStatus = &H2C
        GetMultiBlockSecurityStatus = &H2C

    End Enum

    ''' <summary>
    ''' ISO/IEC 15693-3 request flags byte. Each reader family names the bits its own way, so some
    ''' names share a bit:
    ''' bit 1 (01h) clear = one subcarrier, bit 2 (02h) = high data rate, bit 3 (04h) = inventory,
    ''' bit 5 (10h) = select (AFI when inventory), bit 6 (20h) = address (one slot when inventory),
    ''' bit 7 (40h) = option.
    ''' </summary>
    <Flags()>
    Public Enum RequestFlags As Byte
        SingleSubCarrier = &H0
        HighDataRate = &H2
        Invetory = &H4
        ' Inventory with the slot bit clear: 16 (10h) slots.
        TenSlots = &H4
        SelectFlag = &H10
        AddressMode = &H20
        AddressedMode = &H20
        UID = &H20
        SetWriteOptionFlag = &H40
        WriteOption = &H40
        ISOCmdSet = &H40
        ' S004 sets this on every request, addressed or not, and adds UID when a UID is sent, so
        ' it sets no bit of its own.
        AddressFlag = &H0

    End Enum

    ''' <summary>
    ''' Information flags of a Get System Information reply: which optional fields follow the UID.
    ''' </summary>
    <Flags()>
    Public Enum InfoFlag As Byte
        DSFID = &H1
        AFI = &H2
        MemorySize = &H4
        ICReference = &H8

    End Enum

    ''' <summary>
    ''' First byte of a tag reply. Bit 1 set means an error code follows.
    ''' </summary>
    Public Enum IsoResponseFlagValue As Byte
        Success = &H0
        ErrorFlag = &H1

    End Enum

    ''' <summary>
    ''' ISO/IEC 15693-3 error codes. 0 means no error.
    ''' </summary>
    Public Enum ErrorId As Byte
        NoError = &H0
        CommandNotSupported = &H1
        CommandNotRecognized = &H2
        OptionNotSupported = &H3
        UnknownError = &HF
        BlockNotAvailable = &H10
        BlockAlreadyLocked = &H11
        BlockLocked = &H12
        BlockNotProgrammed = &H13
        BlockNotLocked = &H14

    End Enum

    Public Module ISO15693Support

        Public Function ErrorIdToString(ByVal ErrId As ErrorId) As String
            Select Case ErrId
                Case ErrorId.NoError : Return "No Error"
                Case ErrorId.CommandNotSupported : Return "Command Not Supported"
                Case ErrorId.CommandNotRecognized : Return "Command Not Recognized"
                Case ErrorId.OptionNotSupported : Return "Option Not Supported"
                Case ErrorId.UnknownError : Return "Unknown Error"
                Case ErrorId.BlockNotAvailable : Return "Block Not Available"
                Case ErrorId.BlockAlreadyLocked : Return "Block Already Locked"
                Case ErrorId.BlockLocked : Return "Block Locked, Content Cannot Be Changed"
                Case ErrorId.BlockNotProgrammed : Return "Block Not Programmed"
                Case ErrorId.BlockNotLocked : Return "Block Not Locked"
                Case Else
                    Return "Unknown Error Id: " & CByte(ErrId)
            End Select

        End Function

    End Module

    ''' <summary>
    ''' One ISO 15693 request: flags, command code and the command's own data (UID, block number,
    ''' ...). The reader classes put these after their own request byte.
    ''' </summary>
    Public Class ISO15693Command

        Private mFlags As RequestFlags
        Private mCmdId As CommandId
        Private mData As Byte() = {}

        Public Sub New(ByVal Flags As RequestFlags, ByVal CmdId As CommandId)
            Me.mFlags = Flags
            Me.mCmdId = CmdId
        End Sub

        Public Property Flags As RequestFlags
            Get
                Return Me.mFlags
            End Get
            Set(ByVal Value As RequestFlags)
                Me.mFlags = Value
            End Set
        End Property

        Public ReadOnly Property CmdId As CommandId
            Get
                Return Me.mCmdId
            End Get
        End Property

        ''' <summary>
        ''' Empty until SetData, so a command without data writes nothing after its code.
        ''' </summary>
        Public ReadOnly Property Data As Byte()
            Get
                Return Me.mData
            End Get
        End Property

        Public Sub SetData(ByVal Data As Byte())
            Me.mData = Data
        End Sub

    End Class

    ''' <summary>
    ''' One tag reply: the response flags byte, then either the reply data or, with the error flag,
    ''' one error code.
    ''' </summary>
    Public Class ISO15693Response

        Private mFlags As Byte
        Private mErrId As ErrorId = ErrorId.NoError
        Private mData As Byte() = {}

        Public ReadOnly Property IsError As Boolean
            Get
                Return (Me.mFlags And IsoResponseFlagValue.ErrorFlag) <> 0
            End Get
        End Property

        Public ReadOnly Property ErrId As ErrorId
            Get
                Return Me.mErrId
            End Get
        End Property

        ''' <summary>
        ''' The bytes after the flags byte; empty for an error reply.
        ''' </summary>
        Public ReadOnly Property Data As Byte()
            Get
                Return Me.mData
            End Get
        End Property

        Public Shared Function TryParse(ByVal Bytes As Byte()) As ISO15693Response
            If Bytes Is Nothing Then Return Nothing

            Return TryParse(Bytes, 0, Bytes.Length)

        End Function

        ''' <summary>
        ''' Nothing when there is no flags byte, or when the error flag has no error code after it.
        ''' </summary>
        Public Shared Function TryParse(ByVal Bytes As Byte(), ByVal Offset As Integer, ByVal Count As Integer) As ISO15693Response
            If Bytes Is Nothing OrElse Count < 1 OrElse Offset + Count > Bytes.Length Then Return Nothing

            Dim Rsp As New ISO15693Response
            Rsp.mFlags = Bytes(Offset)

            If Rsp.IsError Then
                If Count < 2 Then Return Nothing
                Rsp.mErrId = CType(Bytes(Offset + 1), ErrorId)

            Else
                Rsp.mData = New Byte(Count - 2) {}
                Array.Copy(Bytes, Offset + 1, Rsp.mData, 0, Count - 1)

            End If

            Return Rsp

        End Function

    End Class

    ''' <summary>
    ''' What a tag reports of itself in an inventory record or a Get System Information reply.
    ''' </summary>
    Public Class TagInfo

        Private mInformationFlag As InfoFlag
        Private mDSFID As Byte
        Private mUID As UInt64

        Public Property InformationFlag As InfoFlag
            Get
                Return Me.mInformationFlag
            End Get
            Set(ByVal Value As InfoFlag)
                Me.mInformationFlag = Value
            End Set
        End Property

        Public Property DSFID As Byte
            Get
                Return Me.mDSFID
            End Get
            Set(ByVal Value As Byte)
                Me.mDSFID = Value
            End Set
        End Property

        Public Property UID As UInt64
            Get
                Return Me.mUID
            End Get
            Set(ByVal Value As UInt64)
                Me.mUID = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads a Get System Information reply: [information flags][8-byte UID, least
        ''' significant byte first][DSFID when its flag is set]... Nothing for an error reply or a
        ''' reply too short for the UID.
        ''' </summary>
        Public Shared Function TryParse(ByVal Rsp As ISO15693Response) As TagInfo
            If Rsp Is Nothing OrElse Rsp.IsError OrElse Rsp.Data.Length < 9 Then Return Nothing

            Dim Info As New TagInfo
            Info.InformationFlag = CType(Rsp.Data(0), InfoFlag)
            ' Read as the inventory records are, with BitConverter.
            Info.UID = BitConverter.ToUInt64(Rsp.Data, 1)

            If (Info.InformationFlag And InfoFlag.DSFID) = InfoFlag.DSFID AndAlso Rsp.Data.Length > 9 Then
                Info.DSFID = Rsp.Data(9)
            End If

            Return Info

        End Function

    End Class

End Namespace
