' Defines the S004 command ids, turns command and error id bytes into readable text, and provides
' the S004 command and response frames built on StxE2Frame. S004Command builds outgoing fast-mode
' frames whose frame id byte is the command id, kept in 00h to 7Fh. S004Response wraps a received
' StxE2Frame and reads that same byte as a command id, or as an error id when it is above 7Fh.
' Both frames' ToString call CommandIdToString, and the response uses ErrorIdToString for errors.
Namespace S004
Public Module S004Support

    ' Command ids S004Comm sends.
    Public Const CmdIdReaderInfo As CommandId = CommandId.GetReaderInfo
    Public Const CmdIdResetReader As CommandId = CommandId.ResetReader
    Public Const SetRFOn As CommandId = CommandId.RFOn
    Public Const SetRFOff As CommandId = CommandId.RFOff
    Public Const DetectChipCmd As CommandId = CommandId.DetectChip
    Public Const ISOCmdExec As CommandId = CommandId.ISOCmdExec

    ''' <summary>
    ''' Returns the enum name of the id, or the number as text when the id has no name. When the
    ''' name contains "Get" and the name with "Set" in its place parses to the same value, both
    ''' names share that id and the text becomes "Get/Set...". A missing Set name makes Enum.Parse
    ''' throw; that is caught, so the plain name comes back.
    ''' </summary>
    Public Function CommandIdToString(CmdId As Byte) As String
        Dim CmdIdStr As String
        CmdIdStr = CType(CmdId, CommandId).ToString

        ' Ordinal comparison, so the match is case-sensitive.
        If CmdIdStr.IndexOf("Get", StringComparison.Ordinal) >= 0 Then
            Try
                Dim SetCmdStr As String = CmdIdStr.Replace("Get", "Set")
                Dim SetCmdId As CommandId = [Enum].Parse(GetType(CommandId), SetCmdStr)
                ' True only when the Set name stands for the very same id byte.
                If SetCmdId = CmdId Then
                    CmdIdStr = CmdIdStr.Replace("Get", "Get/Set")

                End If

            Catch ex As Exception

            End Try

        End If

        Return CmdIdStr
    End Function

    ''' <summary>
    ''' Maps the error byte to fixed text; a value with no case returns its decimal number, so 200
    ''' gives "Unknown Error Id: 200".
    ''' </summary>
    Public Function ErrorIdToString(ErrId As Byte) As String
        Select Case ErrId
            Case ErrorId.UnknownTag : Return "Unknown Tag"
            Case ErrorId.InvalidNumberOfPagesOrBlocks : Return "Invalid Number of Pages and/or Number of Blocks"
            Case ErrorId.IncorrectChipConfiguration : Return "Incorrect Chip Configuration for this Command"
            Case ErrorId.RfNotOn : Return "RF is NOT On"
            Case ErrorId.UnknownCommand : Return "Unknown Command"
            Case ErrorId.IncorrectNumberOfData : Return "Incorrect Number of Data"
            Case ErrorId.EepromFailure : Return "EEPROM Failure"
            Case ErrorId.NoChipFound : Return "No Chip Found In The Field"
            Case ErrorId.CannotReadChip : Return "Can NOT Read the Chip"
            Case ErrorId.IncorrectPassword : Return "Incorrect Password"
            Case ErrorId.Collision : Return "Collision"
            Case ErrorId.ImpossibleReadAfterWrite : Return "Impossible Read After Write"
            Case ErrorId.LockedAccess : Return "Locked Access To A Tag"
            Case ErrorId.ReaderBufferFull : Return "Reader Buffer is Full"
            Case ErrorId.UnstableReceiver : Return "Unstable Receiver"
            Case ErrorId.WriteError : Return "Write Error"

            Case Else
                Return "Unknown Error Id: " & ErrId


        End Select

    End Function

End Module

    ''' <summary>
    ''' Every constructor passes FASTMODE to the base, so serialized commands carry no address byte
    ''' and no CRC.
    ''' </summary>
    Friend Class S004Command
        Inherits StxE2Frame

        Const COMMAND_FRAME_TYPE As StxE2FrameType = StxE2FrameType.FASTMODE

        Public Sub New(CmdId As CommandId)
            MyBase.New(COMMAND_FRAME_TYPE)
            Me.CmdId = CmdId
        End Sub

        Public Sub New(CmdId As CommandId, Data() As Byte)
            MyBase.New(COMMAND_FRAME_TYPE)
            Me.CmdId = CmdId
            Me.SetData(Data)
        End Sub

        Public Sub New(CmdId As CommandId, Data As List(Of Byte()))
            MyBase.New(COMMAND_FRAME_TYPE)
            Me.CmdId = CmdId
            ' Appends to the empty list made by the base field initializer, keeping each array as
            ' its own chunk.
            mData.AddRange(Data)
        End Sub

        Public Property CmdId As CommandId
            Get
                Return Me.mFrameId
            End Get
            Set(Value As CommandId)
                ' Ids above 7Fh mean errors, and S004Response.IsError reads them from the same
                ' byte, so a command id must stay in 00h to 7Fh.
                If Value > &H7F Then Throw New ArgumentOutOfRangeException("CmdId", Value, "CmdId must be between 00h and 7Fh")
                Me.mFrameId = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Dim OutString As String = String.Format("{0}: ", CommandIdToString(CmdId))

            If Me.mData IsNot Nothing Then
                For Each b As Byte() In Me.mData
                    OutString &= RenleTro.Utility.ArrayEx.AsString(b, "X2", " ")
                Next

            End If

            Return OutString

        End Function


    End Class

    Friend Class S004Response
        Inherits StxE2Frame

        Public Sub New(Frame As StxE2Frame)
            MyBase.New(Frame)
        End Sub

        ''' <summary>
        ''' The implicit parameterless base constructor runs, so header and address keep their
        ''' defaults and only the id byte and one data chunk are set.
        ''' </summary>
        Public Sub New(ErrId As Byte, Data() As Byte)
            MyBase.mFrameId = ErrId
            Me.SetData(Data)

        End Sub

        ''' <summary>
        ''' CmdId and ErrId read and write the one frame id byte, so setting either changes the
        ''' other.
        ''' </summary>
        Public Property CmdId As CommandId
            Get
                Return Me.mFrameId
            End Get
            Set(Value As CommandId)
                Me.mFrameId = Value
            End Set
        End Property

        Public Property ErrId As ErrorId
            Get
                Return Me.mFrameId
            End Get
            Set(Value As ErrorId)
                Me.mFrameId = Value
            End Set
        End Property

        ''' <summary>
        ''' A frame id of 80h to FFh marks an error response.
        ''' </summary>
        Public ReadOnly Property IsError As Boolean
            Get
                Return Me.mFrameId > &H7F
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim OutString As String = Nothing

            If Not Me.IsError Then
                OutString = String.Format("{0}: ", CommandIdToString(CmdId))
                If Me.mData IsNot Nothing Then
                    For Each b As Byte() In Me.mData
                        OutString &= RenleTro.Utility.ArrayEx.AsString(b, "X2", " ") & "; "
                    Next
                    ' Trims trailing spaces only, so the text still ends with the last chunk's
                    ' ";".
                    OutString = OutString.TrimEnd(" "c)

                End If


            Else
                ' Example: a frame id of 85h gives "85h: " followed by that byte's error text.
                OutString = String.Format("{0:X2}h: {1}", FrameId, ErrorIdToString(ErrId))

            End If

            Return OutString


        End Function

        ''' <summary>
        ''' Returns Nothing for a missing frame instead of letting the copy constructor throw when
        ''' it reads the header.
        ''' </summary>
        Public Shared Function TryCreate(Frame As StxE2Frame) As S004Response
            If Frame Is Nothing Then
                Return Nothing

            Else
                Return New S004Response(Frame)

            End If

        End Function


    End Class

End Namespace
