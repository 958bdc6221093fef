' StxNG frame layout (the L400 link). Integers are sent low byte first, except the CRC.
'
'   offset  size  field
'   0       1     start byte 02h
'   1       1     address (0 from StxNG.TxCommand)
'   2       2     payload length L = 2 + number of data bytes
'   4       2     payload id: a command id 0000h-7FFFh, the same id in a good reply, or an error
'                 id 8000h-FFFFh in an error reply
'   6       L-2   data
'   4+L     2     CRC, high byte first: StxE2Frame.CalcCRC over offsets 1 to 3+L (every byte
'                 after the start byte), as StxE2 does
'
' A frame is L + 6 bytes. Example: address 0, id 1234h, data AA BB is
' 02 00 04 00 34 12 AA BB, then the CRC of 00 04 00 34 12 AA BB.
'
' Data fields (StxNGPayload): Boolean 1 byte (1/0); UInt16, UInt32, UInt48 and UInt64 low byte
' first (2, 4, 6, 8 bytes); an IP address is 4 bytes in display order a.b.c.d; a string is a
' length byte and then that many ASCII characters; a short version is 2 bytes (major, minor)
' and a long version 4 bytes.

''' <summary>
''' One StxNG frame: an address and a payload, laid out as written at the top of this file.
''' </summary>
Public Class StxNGFrame

    Const START_BYTE As Byte = &H2
    ' Start byte, address, length and CRC: everything but the payload.
    Const FRAME_OVERHEAD As Integer = 6

    Private mAdrs As Byte = 0
    Private mPayload As StxNGPayload

    Public Sub New(ByVal Adrs As Byte, ByVal Payload As StxNGPayload)
        MyBase.New()

        Me.mAdrs = Adrs
        Me.mPayload = Payload

    End Sub

    Public Function GetPayload() As StxNGPayload
        Return Me.mPayload
    End Function

    Public Function GetFrameBytes() As Byte()
        Dim PayloadLen As Integer = 2 + Me.mPayload.DataLength
        Dim FrameBytes() As Byte = New Byte(PayloadLen + FRAME_OVERHEAD - 1) {}

        FrameBytes(0) = START_BYTE
        FrameBytes(1) = Me.mAdrs
        Array.Copy(BitConverter.GetBytes(CUShort(PayloadLen)), 0, FrameBytes, 2, 2)
        Array.Copy(BitConverter.GetBytes(Me.mPayload.PayloadId), 0, FrameBytes, 4, 2)
        Array.Copy(Me.mPayload.Data, 0, FrameBytes, 6, Me.mPayload.DataLength)

        Dim CRC As UShort = StxE2Frame.CalcCRC(FrameBytes, 1, FrameBytes.Length - 3)
        FrameBytes(FrameBytes.Length - 2) = CByte(CRC >> 8)
        FrameBytes(FrameBytes.Length - 1) = CByte(CRC And &HFF)

        Return FrameBytes
    End Function

    Public Shared Function TryParse(ByRef Bytes() As Byte) As StxNGFrame
        Try
            Return StxNGFrame.Parse(Bytes)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same contract as StxE2Frame.Parse: on success the frame is removed from the front of Bytes
    ''' and any following bytes stay; Nothing with Bytes untouched means more data is needed. A
    ''' wrong start byte, a length below 2 or a CRC mismatch discards the whole buffer.
    ''' </summary>
    Public Shared Function Parse(ByRef Bytes() As Byte) As StxNGFrame
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return Nothing

        If Bytes(0) <> START_BYTE Then
            Bytes = {}
            Return Nothing
        End If

        ' Wait until the length field, and then the whole frame, is in the buffer.
        If Bytes.Length < 4 Then Return Nothing
        Dim PayloadLen As Integer = BitConverter.ToUInt16(Bytes, 2)
        Dim FrameLen As Integer = PayloadLen + FRAME_OVERHEAD
        If Bytes.Length < FrameLen Then Return Nothing

        Dim CRC As Integer = (CInt(Bytes(FrameLen - 2)) << 8) Or Bytes(FrameLen - 1)
        If PayloadLen < 2 OrElse CRC <> StxE2Frame.CalcCRC(Bytes, 1, FrameLen - 3) Then
            Bytes = {}
            Return Nothing
        End If

        Dim Data() As Byte = New Byte(PayloadLen - 3) {}
        Array.Copy(Bytes, 6, Data, 0, Data.Length)
        Dim Frame As New StxNGFrame(Bytes(1), New StxNGPayload(BitConverter.ToUInt16(Bytes, 4), Data))

        Dim Rest() As Byte = New Byte(Bytes.Length - FrameLen - 1) {}
        Array.Copy(Bytes, FrameLen, Rest, 0, Rest.Length)
        Bytes = Rest

        Return Frame
    End Function

End Class
