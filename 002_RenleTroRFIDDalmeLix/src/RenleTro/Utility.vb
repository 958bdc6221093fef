Imports System.Runtime.CompilerServices
Imports System.Threading

Namespace Global.RenleTro.Utility

    ''' <summary>
    ''' Byte array helpers. AsString is also an extension method on Byte().
    ''' </summary>
    Public Module ArrayEx

        ''' <summary>
        ''' Each byte formatted with Format, joined by Separator: ("X2", " ") gives "01 A2 FF",
        ''' ("D", ".") gives "1.162.255".
        ''' </summary>
        <Extension()>
        Public Function AsString(ByVal Bytes() As Byte, ByVal Format As String, ByVal Separator As String) As String
            If Bytes Is Nothing Then Return String.Empty

            Return String.Join(Separator, Bytes.Select(Function(b) b.ToString(Format)))

        End Function

        ''' <summary>
        ''' The first ACount bytes of A followed by the first BCount bytes of B, in a new array.
        ''' </summary>
        Public Function Concat(ByVal A() As Byte, ByVal ACount As Integer, ByVal B() As Byte, ByVal BCount As Integer) As Byte()
            Dim Result(ACount + BCount - 1) As Byte

            If ACount > 0 Then Array.Copy(A, 0, Result, 0, ACount)
            If BCount > 0 Then Array.Copy(B, 0, Result, ACount, BCount)

            Return Result

        End Function

        Public Function Clone(ByVal Source() As Byte) As Byte()
            If Source Is Nothing Then Return Nothing

            Return CType(Source.Clone(), Byte())

        End Function

        ''' <summary>
        ''' Copies Source into Dest at DestIndex, last byte first. With BitConverter's
        ''' little-endian bytes this stores a value most significant byte first.
        ''' </summary>
        Public Sub PutInReverse(ByVal Source() As Byte, ByVal Dest() As Byte, ByVal DestIndex As Integer)
            For i As Integer = 0 To Source.Length - 1
                Dest(DestIndex + i) = Source(Source.Length - 1 - i)
            Next

        End Sub

        ''' <summary>
        ''' A reversed copy of Source; Source itself is not changed.
        ''' </summary>
        Public Function GetInReverse(ByVal Source() As Byte) As Byte()
            Dim Result(Source.Length - 1) As Byte

            PutInReverse(Source, Result, 0)

            Return Result

        End Function

    End Module

    ''' <summary>
    ''' Builds a byte array from values. Reader frames are most significant byte first (New() and
    ''' New(False)), like the StxE2 CRC. ISO 15693 payloads are least significant byte first
    ''' (New(True)), like the UIDs the readers return.
    ''' </summary>
    Public Class ByteWriter

        Private mLittleEndian As Boolean
        Private mData As New List(Of Byte)

        Public Sub New()
            Me.New(False)
        End Sub

        Public Sub New(ByVal LittleEndian As Boolean)
            Me.mLittleEndian = LittleEndian
        End Sub

        ''' <summary>
        ''' The bytes written so far, as a new array.
        ''' </summary>
        Public ReadOnly Property Data As Byte()
            Get
                Return Me.mData.ToArray()
            End Get
        End Property

        Public Sub Write(ByVal Value As Byte)
            Me.mData.Add(Value)
        End Sub

        Public Sub Write(ByVal Value() As Byte)
            If Value IsNot Nothing Then Me.mData.AddRange(Value)
        End Sub

        ''' <summary>
        ''' One byte: 1 for True, 0 for False.
        ''' </summary>
        Public Sub Write(ByVal Value As Boolean)
            Me.mData.Add(If(Value, CByte(1), CByte(0)))
        End Sub

        Public Sub Write(ByVal Value As UInt16)
            Me.WriteOrdered(BitConverter.GetBytes(Value))
        End Sub

        Public Sub Write(ByVal Value As UInt32)
            Me.WriteOrdered(BitConverter.GetBytes(Value))
        End Sub

        Public Sub Write(ByVal Values() As UInt32)
            For Each Value As UInt32 In Values
                Me.Write(Value)
            Next
        End Sub

        Public Sub Write(ByVal Value As UInt64)
            Me.WriteOrdered(BitConverter.GetBytes(Value))
        End Sub

        Private Sub WriteOrdered(ByVal Bytes() As Byte)
            ' BitConverter gives the host's order; it is turned into the writer's order.
            If BitConverter.IsLittleEndian <> Me.mLittleEndian Then Array.Reverse(Bytes)
            Me.mData.AddRange(Bytes)
        End Sub

    End Class

    ''' <summary>
    ''' Reads values from a byte array, most significant byte first (the reader frame order that
    ''' ByteWriter uses by default). Each read advances past the bytes it used.
    ''' </summary>
    Public Class ByteReader

        Private mData() As Byte
        Private mIndex As Integer = 0

        Public Sub New(ByVal Data() As Byte)
            Me.mData = Data
        End Sub

        Public Function ReadByte() As Byte
            Dim Value As Byte = Me.mData(Me.mIndex)
            Me.mIndex += 1
            Return Value
        End Function

        Public Function ReadUInt16() As UInt16
            Return BitConverter.ToUInt16(Me.ReadOrdered(2), 0)
        End Function

        Public Function ReadUInt32() As UInt32
            Return BitConverter.ToUInt32(Me.ReadOrdered(4), 0)
        End Function

        Public Function ReadUInt64() As UInt64
            Return BitConverter.ToUInt64(Me.ReadOrdered(8), 0)
        End Function

        Public Function ReadUInt32Array(ByVal Count As Integer) As UInt32()
            Dim Values(Count - 1) As UInt32
            For i As Integer = 0 To Count - 1
                Values(i) = Me.ReadUInt32()
            Next
            Return Values
        End Function

        Public Function ReadUInt64Array(ByVal Count As Integer) As UInt64()
            Dim Values(Count - 1) As UInt64
            For i As Integer = 0 To Count - 1
                Values(i) = Me.ReadUInt64()
            Next
            Return Values
        End Function

        Private Function ReadOrdered(ByVal Size As Integer) As Byte()
            ' Too few bytes left throws, as reading past the end of an array does.
            If Me.mIndex + Size > Me.mData.Length Then Throw New IndexOutOfRangeException()

            Dim Bytes(Size - 1) As Byte
            Array.Copy(Me.mData, Me.mIndex, Bytes, 0, Size)
            Me.mIndex += Size

            ' Most significant byte first on the wire; BitConverter wants the host's order.
            If BitConverter.IsLittleEndian Then Array.Reverse(Bytes)
            Return Bytes
        End Function

    End Class

    ''' <summary>
    ''' Queue between threads. Callers enqueue from any thread; the worker waits on WaitDequeue,
    ''' which stays signalled while items are queued. When the queue is full the oldest item is
    ''' dropped, so a caller never blocks while the worker is busy or offline.
    ''' </summary>
    Public Class BlockingQueue(Of T)

        Private mCapacity As Integer
        Private mItems As New Global.System.Collections.Generic.Queue(Of T)
        Private mWaitDequeue As New ManualResetEvent(False)

        Public Sub New(ByVal Capacity As Integer)
            Me.mCapacity = Capacity
        End Sub

        ''' <summary>
        ''' Signalled while the queue holds at least one item.
        ''' </summary>
        Public ReadOnly Property WaitDequeue As WaitHandle
            Get
                Return Me.mWaitDequeue
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                SyncLock Me.mItems
                    Return Me.mItems.Count = 0
                End SyncLock
            End Get
        End Property

        Public Sub Enqueue(ByVal Item As T)
            SyncLock Me.mItems
                If Me.mItems.Count >= Me.mCapacity Then Me.mItems.Dequeue()
                Me.mItems.Enqueue(Item)
                Me.mWaitDequeue.Set()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Takes the oldest item, waiting until one is queued.
        ''' </summary>
        Public Function Dequeue() As T
            Do
                Me.mWaitDequeue.WaitOne()

                SyncLock Me.mItems
                    If Me.mItems.Count > 0 Then
                        Dim Item As T = Me.mItems.Dequeue()
                        If Me.mItems.Count = 0 Then Me.mWaitDequeue.Reset()
                        Return Item
                    End If
                End SyncLock
            Loop
        End Function

    End Class

End Namespace
