' Exchanges StxNG frames with a reader over a ByteStreamIO link, working with payloads. TxCommand
' wraps an StxNGPayload in an StxNGFrame with an address and sends its bytes. The DataRx handler
' joins incoming bytes to a hold buffer, parses frames and signals a ManualResetEvent. RxResponse
' waits on that event and returns the payload of the latest frame. TxCommand clears the event, so
' a command is sent first and its reply then read.
Imports RenleTro.Utility
Imports System.Threading
Imports RenleTro.Communications
Imports RenleTro.Logger

Public Class StxNG


    Private mRdrCom As ByteStreamIO
    Private mRxDataHoldBuffer() As Byte = {}
    Private mRxEvent As New RxFrameEvent

    Public ReadOnly Property IsConnected As Boolean
        Get
            If Me.mRdrCom Is Nothing Then Return False

            Return Me.mRdrCom.IsConnected

        End Get
    End Property

    ''' <summary>
    ''' Connect does not release an earlier link; ConnectEthernet and ConnectSerial call Disconnect
    ''' first. The cleared hold buffer keeps partial bytes from carrying over.
    ''' </summary>
    Public Sub Connect(ByVal Connector As ByteStreamIO)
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

    Public Function TxCommand(Payload As StxNGPayload) As Boolean
        ' Sends to address 0.
        Return Me.TxCommand(0, Payload)

    End Function

    Public Function TxCommand(ByVal Adrs As Byte,
                              ByVal Payload As StxNGPayload) As Boolean
        Try
            ' Cleared first so RxResponse waits for a frame that arrives after this command.
            Me.mRxEvent.Event.Reset()

            Dim RdrFrame As New StxNGFrame(Adrs, Payload)
            DebugPrintFrame("Tx", RdrFrame)

            Dim Bytes() As Byte = RdrFrame.GetFrameBytes()
            Return Me.mRdrCom.Send(Bytes, Bytes.Length)

        Catch ex As Exception
            ' Failures are logged and reported by returning False.
            AppLogger.LogMsg(LogLevel.[Error], "Exception in StxNG.TxCommand: {0}", ex.Message)

        End Try

        Return False

    End Function

    Public Function RxResponse(Optional Timeout As Integer = -1) As StxNGPayload
        ' Timeout is in milliseconds and -1 waits without limit; a timeout gives Nothing. The
        ' event stays set until the next TxCommand, so repeated calls return the same frame's
        ' payload.
        If Me.mRxEvent.Event.WaitOne(Timeout, False) Then
            Return Me.mRxEvent.RxFrame.GetPayload

        Else
            Return Nothing

        End If

    End Function

    Private Sub mRdrCom_DataRx(ByVal RdrCom As ByteStreamIO,
                               ByVal Data() As Byte,
                               ByVal Count As Integer)


        Dim Bytes() As Byte = ArrayEx.Concat(Me.mRxDataHoldBuffer, Me.mRxDataHoldBuffer.Length, Data, Count)

        Do While Bytes.Length > 0
            ' A parsed frame is cut from the front of Bytes; Nothing ends the loop, leaving the
            ' rest for the next call.
            Dim Frame As StxNGFrame = StxNGFrame.TryParse(Bytes)

            If Frame IsNot Nothing Then
                DebugPrintFrame("Rx", Frame)
                ' Each frame replaces the previous one, so only the last of one call reaches
                ' RxResponse.
                Me.mRxEvent.Set(Frame)

            Else
                Exit Do

            End If

        Loop

        Me.mRxDataHoldBuffer = Bytes


    End Sub

    Private Shared Sub DebugPrintFrame(ByVal Label As String, ByVal Frame As StxNGFrame)

    End Sub

    ''' <summary>
    ''' Pairs the latest received frame with the event that signals its arrival.
    ''' </summary>
    Friend Class RxFrameEvent
        Public [Event] As New ManualResetEvent(False)
        Public RxFrame As StxNGFrame = Nothing

        Public Sub [Set](ByVal RxFrame As StxNGFrame)
            Me.RxFrame = RxFrame
            Me.Event.Set()

        End Sub

    End Class

End Class
