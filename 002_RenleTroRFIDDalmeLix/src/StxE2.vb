' Exchanges StxE2 frames with a reader over a ByteStreamIO link. Connect attaches the DataRx
' handler, and TxCommand serializes a copy of a frame and sends it. RxResponse blocks on a
' ManualResetEvent until the handler has parsed a frame from the incoming bytes. Bytes that do not
' yet form a whole frame wait in a hold buffer for the next DataRx call. TxCommand clears the
' event, so a command is sent first and its reply then read.
Imports RenleTro.RFID.DalmeLix.S004
Imports RenleTro.Utility
Imports System.Threading
Imports RenleTro.Communications

Public Class StxE2


    Private mRdrCom As ByteStreamIO
    Private mRxDataHoldBuffer As Byte() = {}
    Private mRxEvent As New RxPayloadEvent

    Public ReadOnly Property IsConnected As Boolean
        Get
            If Me.mRdrCom Is Nothing Then Return False

            Return Me.mRdrCom.IsConnected

        End Get
    End Property

    ''' <summary>
    ''' Connect does not release an earlier link; ConnectEthernet and ConnectSerial call Disconnect
    ''' first.
    ''' </summary>
    Public Sub Connect(ByVal Connector As ByteStreamIO)
        ' Drops partial bytes from an earlier link so they are not joined to the new stream.
        Me.mRxDataHoldBuffer = {}

        Me.mRdrCom = Connector
        AddHandler Me.mRdrCom.DataRx, AddressOf Me.mRdrCom_DataRx

        If Not Me.mRdrCom.IsConnected Then Me.mRdrCom.Connect()

    End Sub

    Public Sub ConnectEthernet(IPAddress As String, Optional Port As Integer = 4000)
        Me.Disconnect()
        Dim Conn As New EthernetConnection(IPAddress, Port)
        Me.Connect(Conn)

    End Sub

    Public Sub ConnectSerial(ComPort As String, Optional BaudRate As Integer = 115200, Optional Parity As IO.Ports.Parity = IO.Ports.Parity.None, Optional DataBits As Integer = 8, Optional StopBits As IO.Ports.StopBits = IO.Ports.StopBits.One)
        Me.Disconnect()
        Dim Conn As New SerialConnection(ComPort, BaudRate, Parity, DataBits, StopBits)
        Me.Connect(Conn)

    End Sub

    Public Sub Disconnect()
        ' A link that dropped by itself is released too, so its handler no longer feeds this one.
        If Me.mRdrCom IsNot Nothing Then
            RemoveHandler Me.mRdrCom.DataRx, AddressOf Me.mRdrCom_DataRx
            Me.mRdrCom.Disconnect()

        End If

    End Sub

    Public Function TxCommand(Frame As StxE2Frame) As Boolean
        Try
            ' Cleared before sending, so RxResponse waits for a frame that arrives after this
            ' command.
            Me.mRxEvent.Event.Reset()

            ' The copy keeps header, address, frame id and data chunks but not IsVariableLength,
            ' so it is written in the fixed-length layout.
            Dim RdrFrame As New StxE2Frame(Frame)
            DebugPrintFrame("Tx", RdrFrame)

            Dim Bytes() As Byte = RdrFrame.GetFrameBytes
            Return Me.mRdrCom.Send(Bytes, Bytes.Length)

        Catch ex As Exception
            Debug.WriteLine("Exception in Tagys.StxE2.TxCommand: " & ex.Message)

        End Try

        Return False

    End Function

    Public Function RxResponse(Optional Timeout As Integer = -1) As StxE2Frame
        ' Timeout is in milliseconds and -1 waits without limit. The event stays set, so later
        ' calls return the same frame until the next TxCommand.
        If Me.mRxEvent.Event.WaitOne(Timeout, False) Then
            Return Me.mRxEvent.RxFrame

        Else
            Return Nothing

        End If

    End Function

    Private Sub mRdrCom_DataRx(ByVal RdrCom As ByteStreamIO,
                               ByVal Data() As Byte,
                               ByVal Count As Integer)


        Dim Bytes() As Byte = ArrayEx.Concat(Me.mRxDataHoldBuffer, Me.mRxDataHoldBuffer.Length, Data, Count)
        Do While Bytes.Length > 0
            ' TryParse cuts a parsed frame from the front of Bytes. It returns Nothing either when
            ' the bytes are incomplete, leaving them, or when the first byte is no frame type,
            ' emptying them.
            Dim Frame As StxE2Frame = StxE2Frame.TryParse(Bytes)

            If Frame IsNot Nothing Then
                DebugPrintFrame("Rx", Frame)
                ' Each frame replaces the last, so of several frames in one call only the final
                ' one reaches RxResponse.
                Me.mRxEvent.Set(Frame)

            Else
                Exit Do

            End If

        Loop

        ' What is left is the start of an unfinished frame.
        Me.mRxDataHoldBuffer = Bytes


    End Sub

    Private Shared Sub DebugPrintFrame(ByVal Label As String, ByVal Frame As StxE2Frame)

    End Sub

    Public Class RxPayloadEvent
        Public [Event] As New ManualResetEvent(False)
        Public RxFrame As StxE2Frame = Nothing

        Public Sub [Set](ByVal RxFrame As StxE2Frame)
            Me.RxFrame = RxFrame
            Me.Event.Set()

        End Sub

    End Class

End Class
