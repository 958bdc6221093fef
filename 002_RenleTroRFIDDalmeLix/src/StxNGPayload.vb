''' <summary>
''' The payload carried by one StxNG frame: a 16-bit id and the data bytes. Commands use ids
''' 0000h-7FFFh, and a reply id of 8000h or more is an error code. The field encodings are
''' written down at the top of StxNGFrame.vb.
''' </summary>
Public Class StxNGPayload

    Protected mPayloadId As UInt16 = 0
    Protected mData() As Byte = {}

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The data array is shared with the source payload.
    ''' </summary>
    Public Sub New(ByVal Payload As StxNGPayload)
        MyBase.New()

        Me.mPayloadId = Payload.PayloadId
        Me.mData = Payload.Data

    End Sub

    Public Sub New(ByVal PayloadId As UInt16, ByVal Data() As Byte)
        MyBase.New()

        Me.mPayloadId = PayloadId
        Me.SetData(Data)

    End Sub

    Public ReadOnly Property PayloadId As UInt16
        Get
            Return Me.mPayloadId
        End Get
    End Property

    Public ReadOnly Property Data As Byte()
        Get
            Return Me.mData
        End Get
    End Property

    Public ReadOnly Property DataLength As Integer
        Get
            Return Me.mData.Length
        End Get
    End Property

    Public Sub SetData(ByVal Data() As Byte)
        Me.mData = Data

    End Sub

#Region "AppendData"
    ' Each overload adds its field at the end of the data. Integers go low byte first.

    Public Sub AppendData(ByVal Data() As Byte)
        Dim Bytes() As Byte = New Byte(Me.mData.Length + Data.Length - 1) {}

        Array.Copy(Me.mData, Bytes, Me.mData.Length)
        Array.Copy(Data, 0, Bytes, Me.mData.Length, Data.Length)
        Me.mData = Bytes

    End Sub

    ''' <summary>
    ''' One byte: 1 for True, 0 for False.
    ''' </summary>
    Public Sub AppendData(ByVal Data As Boolean)
        Me.AppendData(CByte(If(Data, 1, 0)))
    End Sub

    Public Sub AppendData(ByVal Data As Byte)
        Me.AppendData(New Byte() {Data})
    End Sub

    Public Sub AppendData(ByVal Data As UInt16)
        Me.AppendData(BitConverter.GetBytes(Data))
    End Sub

    Public Sub AppendData(ByVal Data As UInt32)
        Me.AppendData(BitConverter.GetBytes(Data))
    End Sub

    Public Sub AppendData(ByVal Data As UInt64)
        Me.AppendData(BitConverter.GetBytes(Data))
    End Sub

    ''' <summary>
    ''' A length byte, then the text as ASCII. A text of more than 255 characters throws.
    ''' </summary>
    Public Sub AppendData(ByVal Data As String)
        Dim Text() As Byte = System.Text.Encoding.ASCII.GetBytes(Data)

        Me.AppendData(CByte(Text.Length))
        Me.AppendData(Text)

    End Sub
#End Region

#Region "Random access"
    ' Reads at a fixed offset into the data. An offset past the end throws.

    Public Function GetUInt8(ByVal Index As Integer) As Byte
        Return Me.mData(Index)
    End Function

    Public Function GetBoolean(ByVal Index As Integer) As Boolean
        Return Me.mData(Index) <> 0
    End Function

    Public Function GetUInt16(ByVal Index As Integer) As UInt16
        Return BitConverter.ToUInt16(Me.mData, Index)
    End Function

    Public Function GetUInt32(ByVal Index As Integer) As UInt32
        Return BitConverter.ToUInt32(Me.mData, Index)
    End Function

    ''' <summary>
    ''' The four octets travel in display order (a.b.c.d), so the value's low byte is the first
    ''' octet, as EthernetConfig prints it and as AppendData(UInt32) sends it back.
    ''' </summary>
    Public Function GetIPAdrs(ByVal Index As Integer) As UInt32
        Return Me.GetUInt32(Index)
    End Function

    Public Function GetBytes(ByVal Index As Integer, ByVal Count As Integer) As Byte()
        Dim Bytes() As Byte = New Byte(Count - 1) {}

        Array.Copy(Me.mData, Index, Bytes, 0, Count)
        Return Bytes

    End Function
#End Region

#Region "Parse"
    ' Each Parse reads at Index and moves Index past the field.

    Public Function ParseUInt8(ByRef Index As Integer) As Byte
        Index += 1
        Return Me.GetUInt8(Index - 1)
    End Function

    Public Function ParseInt8(ByRef Index As Integer) As SByte
        ' Two's complement: the byte C8h reads as -56.
        Return CSByte((CInt(Me.ParseUInt8(Index)) Xor &H80) - &H80)
    End Function

    Public Function ParseBoolean(ByRef Index As Integer) As Boolean
        Return Me.ParseUInt8(Index) <> 0
    End Function

    Public Function ParseUInt16(ByRef Index As Integer) As UInt16
        Index += 2
        Return Me.GetUInt16(Index - 2)
    End Function

    Public Function ParseUInt32(ByRef Index As Integer) As UInt32
        Index += 4
        Return Me.GetUInt32(Index - 4)
    End Function

    ''' <summary>
    ''' Six bytes, low byte first.
    ''' </summary>
    Public Function ParseUInt48(ByRef Index As Integer) As UInt64
        Dim Bytes() As Byte = New Byte(7) {}

        Array.Copy(Me.ParseBytes(Index, 6), Bytes, 6)
        Return BitConverter.ToUInt64(Bytes, 0)

    End Function

    Public Function ParseBytes(ByRef Index As Integer, ByVal Count As Integer) As Byte()
        Index += Count
        Return Me.GetBytes(Index - Count, Count)
    End Function

    ''' <summary>
    ''' A length byte, then that many ASCII characters.
    ''' </summary>
    Public Function ParseString(ByRef Index As Integer) As String
        Dim Length As Integer = Me.ParseUInt8(Index)

        Return System.Text.Encoding.ASCII.GetString(Me.ParseBytes(Index, Length))

    End Function

    ''' <summary>
    ''' Two bytes, major and minor: 01 02 reads as 1.2.
    ''' </summary>
    Public Function ParseVersionShort(ByRef Index As Integer) As Byte()
        Return Me.ParseBytes(Index, 2)
    End Function

    ''' <summary>
    ''' Four bytes: 01 02 03 04 reads as 1.2.3.4.
    ''' </summary>
    Public Function ParseVersionLong(ByRef Index As Integer) As Byte()
        Return Me.ParseBytes(Index, 4)
    End Function
#End Region

End Class
