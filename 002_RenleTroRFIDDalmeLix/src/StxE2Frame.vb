''' <summary>
''' Holds one StxE2 frame and converts it to and from wire bytes. The frame has a header byte that
''' selects the frame type, an optional address, a frame id and data kept as a list of byte chunks.
''' GetFrameBytes lays out header, address (STANDARD and NOTSECURED only), frame id, length field,
''' data and, for STANDARD and NOTADDRESSED, a two-byte CRC. Parse reads that layout from the front
''' of a receive buffer and hands the rest back through its ByRef argument. Both rely on
''' FrameLength, derived from MinimumFrameLength and DataLen, so header and IsVariableLength must be
''' set before either is used.
''' </summary>
Public Class StxE2Frame

    ''' <summary>
    ''' Each value is the header byte that starts a frame of that type.
    ''' </summary>
    Public Enum StxE2FrameType As Byte
        STANDARD = &H2
        NOTSECURED = &H6
        NOTADDRESSED = &HE
        FASTMODE = &H1E

    End Enum

    'Minimum frame length without Data field (standard frame: 6 - not-addressed: 5 - not-secured: 4 - fast mode: 3)
    Const MIN_FRAME_STANDARD_LENGTH As Integer = 6
    Const MIN_FRAME_NOTSECURED_LENGTH As Integer = 4
    Const MIN_FRAME_NOTADDRESSED_LENGTH As Integer = 5
    Const MIN_FRAME_FASTMODE_LENGTH As Integer = 3
    Public Const MAX_STRING_LENGTH As Integer = 100

    ''' <summary>
    ''' The header byte doubles as the frame type and decides which fields GetFrameBytes and Parse
    ''' handle.
    ''' </summary>
    Protected mHeader As Byte
    Protected mAdrs As Byte = 0
    Protected mFrameId As Byte = 0
    Protected mIsVariableLength As Boolean = False
    ''' <summary>
    ''' Starts empty; each SetData overload replaces the list rather than adding to it.
    ''' </summary>
    Protected mData As List(Of Byte()) = New List(Of Byte())()

    Public Sub New()

    End Sub

    Public Sub New(ByVal Header As Byte)
        MyBase.New()

        Me.mHeader = Header

    End Sub

    Public Sub New(ByVal Frame As StxE2Frame)
        MyBase.New()

        Me.mHeader = Frame.Header
        Me.mAdrs = Frame.Adrs
        Me.mFrameId = Frame.FrameId


        Me.SetData(Frame.Data)

    End Sub

    ''' <summary>
    ''' Counts header, frame id and length byte. STANDARD and NOTSECURED add an address byte, and
    ''' STANDARD and NOTADDRESSED add two CRC bytes. So STANDARD is 1+1+1+1+2 = 6 and FASTMODE is
    ''' 1+1+1 = 3; a header outside the enum gives 0.
    ''' </summary>
    Public ReadOnly Property MinimumFrameLength As Integer
        Get
            Select Case Me.FrameType
                Case StxE2FrameType.STANDARD : Return MIN_FRAME_STANDARD_LENGTH
                Case StxE2FrameType.NOTSECURED : Return MIN_FRAME_NOTSECURED_LENGTH
                Case StxE2FrameType.NOTADDRESSED : Return MIN_FRAME_NOTADDRESSED_LENGTH
                Case StxE2FrameType.FASTMODE : Return MIN_FRAME_FASTMODE_LENGTH
                Case Else : Return 0

            End Select

        End Get

    End Property

    ''' <summary>
    ''' Bytes before the data field: header, frame id and length byte, plus the address byte for
    ''' STANDARD and NOTSECURED.
    ''' </summary>
    Public ReadOnly Property HeaderLength As Integer
        Get
            Select Case CType(Me.mHeader, StxE2FrameType)
                Case StxE2FrameType.STANDARD : Return 4
                Case StxE2FrameType.NOTSECURED : Return 4
                Case StxE2FrameType.NOTADDRESSED : Return 3
                Case StxE2FrameType.FASTMODE : Return 3
                Case Else : Return 0

            End Select
        End Get

    End Property

    Public Property FrameType As StxE2FrameType
        Get
            Return CType(Me.mHeader, StxE2FrameType)
        End Get
        Set(ByVal Value As StxE2FrameType)
            Me.mHeader = Value
        End Set
    End Property

    Public Property Header As Byte
        Get
            Return Me.mHeader

        End Get

        Set(ByVal Value As Byte)
            Me.mHeader = Value

        End Set

    End Property

    Public Property Adrs As Byte
        Get
            Return Me.mAdrs
        End Get
        Set(ByVal Value As Byte)
            Me.mAdrs = Value
        End Set
    End Property

    Public Property FrameId As Byte
        Get
            Return Me.mFrameId
        End Get
        Set(ByVal Value As Byte)
            Me.mFrameId = Value
        End Set
    End Property

    Public Property IsVariableLength As Boolean
        Get
            Return Me.mIsVariableLength
        End Get
        Set(Value As Boolean)
            Me.mIsVariableLength = Value
        End Set
    End Property

    Public ReadOnly Property Data As List(Of Byte())
        Get
            Return Me.mData
        End Get
    End Property

    ''' <summary>
    ''' Each variable-length chunk counts one extra length byte. Only a fixed-length frame writes
    ''' it into its length byte, so only there must it fit in a byte.
    ''' </summary>
    Public ReadOnly Property DataLen As Integer
        Get
            Dim PayloadLen As Integer = 0
            Dim Bytes As Byte()

            If Me.mData IsNot Nothing Then

                ' Example: chunks of 2 and 3 bytes give 5 in the fixed layout and 7 when
                ' variable-length.
                For Each Bytes In Me.mData
                    If Me.mIsVariableLength Then
                        PayloadLen += Bytes.Length + 1
                    Else
                        PayloadLen += Bytes.Length
                    End If
                Next

            End If

            Return PayloadLen
        End Get
    End Property

    ''' <summary>
    ''' In the variable layout the opening FFh sits in the length byte's slot, already counted in
    ''' the minimum; the extra 1 is the closing FFh. A variable FASTMODE frame with chunks of 2 and
    ''' 3 bytes is 3 + 7 + 1 = 11 bytes.
    ''' </summary>
    Public ReadOnly Property FrameLength As Integer
        Get
            If mIsVariableLength Then
                Return Me.MinimumFrameLength + DataLen() + 1
            Else
                Return Me.MinimumFrameLength + DataLen()
            End If
        End Get
    End Property

    Public Sub SetData(ByVal Data As Byte())
        Me.mData = New List(Of Byte())()
        Me.mData.Add(Data)

    End Sub

    ''' <summary>
    ''' The new list holds the caller's arrays, so later changes to the caller's list do not reach
    ''' this frame.
    ''' </summary>
    Public Sub SetData(ByVal Data As List(Of Byte()))
        Me.mData = New List(Of Byte())()
        Me.mData.AddRange(Data)

    End Sub

    ''' <summary>
    ''' Copies the first Length bytes of Data into one new chunk.
    ''' </summary>
    Public Sub SetData(ByVal Data As Byte(), ByVal Length As Integer)
        Dim Bytes() As Byte = New Byte(Length - 1) {}

        Array.Copy(Data, Bytes, Length)
        Me.SetData(Bytes)

    End Sub

    ''' <summary>
    ''' Copies Length bytes starting at Index into one new chunk.
    ''' </summary>
    Public Sub SetData(ByVal Data As Byte(), ByVal Index As Integer, ByVal Length As Integer)
        Dim Bytes() As Byte = New Byte(Length - 1) {}

        Array.Copy(Data, Index, Bytes, 0, Length)
        Me.SetData(Bytes)

    End Sub

    ''' <summary>
    ''' Hands out a new list holding the frame's own chunk arrays.
    ''' </summary>
    Public Sub GetData(ByRef Bytes As List(Of Byte()))
        Bytes = New List(Of Byte())()
        Bytes.AddRange(Me.mData)

    End Sub


    ''' <summary>
    ''' Writes the fixed-length layout (the length byte is DataLen and the chunks are copied back to
    ''' back) or, for IsVariableLength, the FFh marker, each chunk after its length byte and the
    ''' closing FFh.
    ''' </summary>
    Public Function GetFrameBytes() As Byte()
        Dim BufIndex As Integer = 0
        ' Sized from FrameLength, so every index written below, CRC slot included, falls inside
        ' the buffer.
        Dim FrameBytes() As Byte = New Byte(Me.FrameLength - 1) {}

        FrameBytes(0) = Me.mHeader

        Select Case Me.FrameType
            Case StxE2FrameType.STANDARD, StxE2FrameType.NOTSECURED
                FrameBytes(1) = Me.mAdrs
                FrameBytes(2) = Me.mFrameId
                FrameBytes(3) = If(Me.mIsVariableLength, CByte(&HFF), Me.DataLen)
                BufIndex = 4

                For Each Bytes As Byte() In Me.mData
                    ' In the variable layout each chunk is preceded by its own length byte.
                    If Me.mIsVariableLength Then FrameBytes(BufIndex) = CByte(Bytes.Length) : BufIndex += 1
                    Array.Copy(Bytes, 0, FrameBytes, BufIndex, Bytes.Length)
                    BufIndex += Bytes.Length
                Next
                If Me.mIsVariableLength Then FrameBytes(BufIndex) = &HFF

                If Me.FrameType = StxE2FrameType.STANDARD Then
                    ' The CRC covers FrameLength - 3 bytes from index 1, which is everything but
                    ' the header and the two CRC bytes, and fills the last two bytes. For a fixed
                    ' STANDARD frame with 2 data bytes, that is indices 1 to 5 of an 8-byte
                    ' buffer.
                    RenleTro.Utility.ArrayEx.PutInReverse(BitConverter.GetBytes(StxE2Frame.CalcCRC(FrameBytes, 1, FrameBytes.Length - 3)), FrameBytes, FrameBytes.Length - 2)

                End If

            ' With no address byte, the frame id sits at index 1 and the length byte at index 2.
            Case StxE2FrameType.NOTADDRESSED, StxE2FrameType.FASTMODE
                FrameBytes(1) = Me.mFrameId
                FrameBytes(2) = If(Me.mIsVariableLength, CByte(&HFF), Me.DataLen)
                BufIndex = 3

                For Each Bytes As Byte() In Me.mData
                    If Me.mIsVariableLength Then FrameBytes(BufIndex) = CByte(Bytes.Length) : BufIndex += 1
                    Array.Copy(Bytes, 0, FrameBytes, BufIndex, Bytes.Length)
                    BufIndex += Bytes.Length
                Next
                If Me.mIsVariableLength Then FrameBytes(BufIndex) = &HFF

                ' FASTMODE gets no CRC; its minimum length of 3 leaves no room for one.
                If Me.FrameType = StxE2FrameType.NOTADDRESSED Then
                    RenleTro.Utility.ArrayEx.PutInReverse(BitConverter.GetBytes(StxE2Frame.CalcCRC(FrameBytes, 1, FrameBytes.Length - 3)), FrameBytes, FrameBytes.Length - 2)

                End If

        End Select

        Return FrameBytes
    End Function

    Public Overrides Function ToString() As String
        Dim Text As String = Nothing

        Select Case CType(Me.mHeader, StxE2FrameType)
            Case StxE2FrameType.STANDARD, StxE2FrameType.NOTSECURED
                ' The length shown is DataLen, even for a variable-length frame whose wire length
                ' byte is FFh.
                Text = String.Format("{0:X2}h, {1:X2}h {2:X2}h, {3:X2}h : ", Me.mHeader, Me.mAdrs, Me.FrameId, Me.DataLen)

            Case StxE2FrameType.NOTADDRESSED, StxE2FrameType.FASTMODE
                Text = String.Format("{0:X2}h, {1:X2}h {2:X2}h : ", Me.mHeader, Me.FrameId, Me.DataLen)

            Case Else
                Text = String.Format("{0:X2}h, {1:X2}h {2:X2}h, {3:X2}h : ", Me.mHeader, Me.mAdrs, Me.FrameId, Me.DataLen)

        End Select

        If Me.mData IsNot Nothing Then
            ' Several chunks are each followed by "; ", while a single chunk is shown alone.
            If Me.mData.Count > 1 Then

                For Each Bytes As Byte() In Me.mData
                    Text &= RenleTro.Utility.ArrayEx.AsString(Bytes, "X2", " ") & "; "
                Next

            ElseIf Me.mData.Count = 1 Then
                Text &= RenleTro.Utility.ArrayEx.AsString(Me.mData(0), "X2", " ")

            End If
        End If

        Return Text

    End Function

    Public Shared Function CalcCRC(ByVal Bytes() As Byte) As UShort
        Return CalcCRC(Bytes, 0, Bytes.Length)

    End Function

    Public Shared Function CalcCRC(ByVal Bytes() As Byte, ByVal Count As Integer) As UShort
        Return CalcCRC(Bytes, 0, Count)

    End Function


    ''' <summary>
    ''' Bit-reflected CRC-16 with polynomial 8408h, the reflected form of 1021h, starting from 0
    ''' with no final XOR. Each byte is XORed into the low end and shifted out low bit first.
    ''' </summary>
    Public Shared Function CalcCRC(ByVal Bytes() As Byte,
                                   ByVal Offset As Integer,
                                   ByVal Count As Integer) As UShort

        Dim Lfsr As Integer = &H0
        Dim BufIndex As Integer
        Dim BitIndex As Integer

        For BufIndex = Offset To Offset + Count - 1

            Lfsr = Lfsr Xor Bytes(BufIndex)

            For BitIndex = 0 To 7

                If Convert.ToBoolean(Lfsr And &H1) Then
                    Lfsr = ((Lfsr >> 1) Xor &H8408)
                Else
                    Lfsr = (Lfsr >> 1)

                End If

            Next

        Next

        ' Right shifts and a 16-bit XOR keep Lfsr below 10000h, so the conversion to UShort cannot
        ' overflow.
        Return Lfsr

    End Function


    ''' <summary>
    ''' Any exception from Parse becomes Nothing.
    ''' </summary>
    Public Shared Function TryParse(ByRef Bytes() As Byte) As StxE2Frame
        Try
            Return StxE2Frame.Parse(Bytes)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Reads one frame from the front of Bytes. While the frame is incomplete it returns Nothing
    ''' and leaves Bytes unchanged. When the first byte is no known header it returns Nothing and
    ''' empties Bytes. On success only what follows the frame stays in Bytes, and the CRC bytes are
    ''' stepped over, not stored.
    ''' </summary>
    Public Shared Function Parse(ByRef Bytes() As Byte) As StxE2Frame
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return Nothing

        ' The whole buffer is dropped, not just its first byte, so parsing restarts with the next
        ' bytes received.
        If Not [Enum].IsDefined(GetType(StxE2FrameType), Bytes(0)) Then
            Bytes = {}
            Return Nothing
        End If

        Dim frame As StxE2Frame = New StxE2Frame(Bytes(0))
        ' Too short even for the fixed fields, so Nothing lets the caller wait for more bytes.
        If Bytes.Length < frame.MinimumFrameLength Then Return Nothing

        Dim Index As Integer = 1
        Dim LengthByte As Integer
        Dim PayloadLen As Integer
        Dim FrameLen As Integer

        Select Case frame.FrameType
            Case StxE2FrameType.STANDARD, StxE2FrameType.NOTSECURED
                frame.Adrs = Bytes(Index)

                Index += 1
            Case StxE2FrameType.NOTADDRESSED, StxE2FrameType.FASTMODE

        End Select

        ' Index is 2 after an address byte and 1 without one.
        frame.FrameId = Bytes(Index)
        Index += 1

        ' The byte read into LengthByte is the length field: FFh marks a variable-length payload, and
        ' any other value is the count of data bytes.
        LengthByte = Bytes(Index)
        Index += 1

        If LengthByte = &HFF Then
            frame.IsVariableLength = True

            PayloadLen = 0
            Dim found As Boolean = False
            Dim lpayload As List(Of Byte()) = New List(Of Byte())()
            Dim parseBytes() As Byte

            ' Reads chunk after chunk until a length byte of FFh. Example: after the opening FFh,
            ' the bytes 02 AA BB 01 CC FF give the chunks AA BB and CC.
            While Index <= Bytes.Length - 1

                PayloadLen = Bytes(Index)

                If PayloadLen = &HFF Then
                    frame.SetData(lpayload)
                    found = True
                    Exit While

                End If

                ' The chunk would run past the end of the buffer, so the frame is not complete
                ' yet.
                If Bytes.Length < Index + 1 + PayloadLen Then
                    Return Nothing

                End If

                parseBytes = New Byte(PayloadLen - 1) {}
                Array.Copy(Bytes, Index + 1, parseBytes, 0, PayloadLen)
                lpayload.Add(parseBytes)
                Index += PayloadLen + 1
            End While

            ' The closing FFh has not arrived yet.
            If Not found Then
                Return Nothing

            End If

        Else
            frame.IsVariableLength = False

            ' Example: for a STANDARD frame (minimum 6) in a 9-byte buffer, a length byte of at
            ' most 3 passes, leaving room for the data and the two CRC bytes.
            If LengthByte > Bytes.Length - frame.MinimumFrameLength Then Return Nothing
            frame.SetData(Bytes, Index, LengthByte)

        End If

        ' A variable-length frame is complete only once any CRC after its closing FFh is there.
        If Bytes.Length < frame.FrameLength Then Return Nothing
        ' Here FrameLen counts the bytes after this frame; a 10-byte buffer holding a 7-byte frame
        ' leaves 3.
        FrameLen = Bytes.Length - frame.FrameLength

        If FrameLen > 0 Then
            Dim newbuffer() As Byte = New Byte(FrameLen - 1) {}
            'The bytes following this frame are stored back to the input buffer.

            Array.Copy(Bytes, frame.FrameLength, newbuffer, 0, FrameLen)
            Bytes = newbuffer

        Else
            Bytes = {}

        End If

        Return frame

    End Function


End Class
