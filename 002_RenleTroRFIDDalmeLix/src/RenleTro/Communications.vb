Imports System.Net.Sockets

Namespace Global.RenleTro.Communications

    ''' <summary>
    ''' Base of the byte links (TCP, serial port, USB). Connect opens the link with the settings
    ''' given to the constructor. Received bytes are handed to DataRx from the link's own receive
    ''' thread, so handlers run on that thread.
    ''' </summary>
    Public MustInherit Class ByteStreamIO

        Private Const RX_BUFFER_SIZE As Integer = 1024

        Private mRxStream As IO.Stream = Nothing
        Private mRxLock As New Object

        ''' <summary>
        ''' Only the first Count bytes of Data are valid. The buffer is reused for the next read,
        ''' so a handler copies what it keeps.
        ''' </summary>
        Public Event DataRx(ByVal Sender As ByteStreamIO, ByVal Data() As Byte, ByVal Count As Integer)

        Public MustOverride ReadOnly Property IsConnected As Boolean

        ''' <summary>
        ''' False when the link cannot be opened; no exception reaches the caller.
        ''' </summary>
        Public MustOverride Function Connect() As Boolean

        Public MustOverride Sub Disconnect()

        ''' <summary>
        ''' Sends the first Count bytes of Data. False when the link is closed or the write fails.
        ''' </summary>
        Public MustOverride Function Send(ByVal Data() As Byte, ByVal Count As Integer) As Boolean

        ''' <summary>
        ''' Starts the receive thread on an opened stream. The thread ends when the stream is
        ''' closed or reports its end. If that stream is still the current one, the link is then
        ''' disconnected, so IsConnected turns False when the other side goes away. A subclass
        ''' calls this before it makes the new link current.
        ''' </summary>
        Protected Sub StartReceiving(ByVal Stream As IO.Stream)
            SyncLock Me.mRxLock
                Me.mRxStream = Stream
            End SyncLock

            Dim RxThread As New Global.System.Threading.Thread(Sub() Me.ReceiveLoop(Stream))
            RxThread.IsBackground = True
            RxThread.Name = Me.GetType().Name & " Rx"
            RxThread.Start()

        End Sub

        Private Sub ReceiveLoop(ByVal Stream As IO.Stream)
            Dim Buffer(RX_BUFFER_SIZE - 1) As Byte

            Try
                Do
                    Dim Count As Integer = Stream.Read(Buffer, 0, Buffer.Length)
                    If Count <= 0 Then Exit Do

                    RaiseEvent DataRx(Me, Buffer, Count)
                Loop

            Catch ex As Exception
                ' A closed stream ends the read with an exception. An exception from a handler
                ' also ends reception here instead of ending the process.
                Debug.WriteLine("ByteStreamIO receive ended: " & ex.Message)

            End Try

            ' A stream replaced by a later Connect must not close the new link.
            SyncLock Me.mRxLock
                If Stream Is Me.mRxStream Then
                    Me.mRxStream = Nothing
                    Me.Disconnect()
                End If
            End SyncLock

        End Sub

    End Class

    ''' <summary>
    ''' TCP client link. The constructor only keeps the address; Connect opens it.
    ''' </summary>
    Public Class EthernetConnection
        Inherits ByteStreamIO

        Private mIPAddress As String
        Private mPort As Integer
        Private mClient As TcpClient = Nothing
        Private mLock As New Object

        Public Sub New(ByVal IPAddress As String, ByVal Port As Integer)
            Me.mIPAddress = IPAddress
            Me.mPort = Port
        End Sub

        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                Dim Client As TcpClient = Me.mClient
                Return Client IsNot Nothing AndAlso Client.Connected
            End Get
        End Property

        Public Overrides Function Connect() As Boolean
            Me.Disconnect()

            Dim Client As New TcpClient()
            Try
                Client.NoDelay = True
                Client.Connect(Me.mIPAddress, Me.mPort)

                Me.StartReceiving(Client.GetStream())
                SyncLock Me.mLock
                    Me.mClient = Client
                End SyncLock

                Return True

            Catch ex As Exception
                Debug.WriteLine("EthernetConnection.Connect: " & ex.Message)
                Client.Close()

            End Try

            Return False

        End Function

        Public Overrides Sub Disconnect()
            SyncLock Me.mLock
                If Me.mClient IsNot Nothing Then
                    Me.mClient.Close()
                    Me.mClient = Nothing
                End If
            End SyncLock

        End Sub

        Public Overrides Function Send(ByVal Data() As Byte, ByVal Count As Integer) As Boolean
            Try
                Dim Client As TcpClient = Me.mClient
                If Client Is Nothing Then Return False

                Client.GetStream().Write(Data, 0, Count)
                Return True

            Catch ex As Exception
                Debug.WriteLine("EthernetConnection.Send: " & ex.Message)

            End Try

            Return False

        End Function

    End Class

    ''' <summary>
    ''' Serial port link. The settings come from the constructor, or from Connect with arguments.
    ''' </summary>
    Public Class SerialConnection
        Inherits ByteStreamIO

        Private mComPort As String
        Private mBaudRate As Integer
        Private mParity As System.IO.Ports.Parity = System.IO.Ports.Parity.None
        Private mDataBits As Integer = 8
        Private mStopBits As System.IO.Ports.StopBits = System.IO.Ports.StopBits.One
        Private mPort As System.IO.Ports.SerialPort = Nothing
        Private mClient As System.Net.Sockets.TcpClient = Nothing
        Private mLock As New Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal ComPort As String, ByVal BaudRate As Integer, ByVal Parity As System.IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As System.IO.Ports.StopBits)
            Me.mComPort = ComPort
            Me.mBaudRate = BaudRate
            Me.mParity = Parity
            Me.mDataBits = DataBits
            Me.mStopBits = StopBits
        End Sub

        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                Dim Port As System.IO.Ports.SerialPort = Me.mPort
                Dim Client As System.Net.Sockets.TcpClient = Me.mClient
                Return (Port IsNot Nothing AndAlso Port.IsOpen) OrElse (Client IsNot Nothing AndAlso Client.Connected)
            End Get
        End Property

        Public Overloads Overrides Function Connect() As Boolean
            Me.Disconnect()

            Try
                If Me.mComPort.StartsWith("tcp:") Then
                    ' tcp:host:port is a serial line carried over TCP (a line converter, or the
                    ' reader simulator where no serial device can be had).
                    Dim Parts() As String = Me.mComPort.Split(":"c)
                    Dim Client As New System.Net.Sockets.TcpClient(Parts(1), CInt(Parts(2)))
                    Me.StartReceiving(Client.GetStream())
                    SyncLock Me.mLock
                        Me.mClient = Client
                    End SyncLock
                    Return True
                End If

                Dim Port As New System.IO.Ports.SerialPort(Me.mComPort, Me.mBaudRate, Me.mParity, Me.mDataBits, Me.mStopBits)
                Port.Open()

                Me.StartReceiving(Port.BaseStream)
                SyncLock Me.mLock
                    Me.mPort = Port
                End SyncLock

                Return True

            Catch ex As Exception
                Debug.WriteLine("SerialConnection.Connect: " & ex.Message)

            End Try

            Return False

        End Function

        ''' <summary>
        ''' Keeps the given settings, then opens the port with them.
        ''' </summary>
        Public Overloads Function Connect(ByVal ComPort As String, ByVal BaudRate As Integer, ByVal Parity As System.IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As System.IO.Ports.StopBits) As Boolean
            Me.mComPort = ComPort
            Me.mBaudRate = BaudRate
            Me.mParity = Parity
            Me.mDataBits = DataBits
            Me.mStopBits = StopBits

            Return Me.Connect()

        End Function

        Public Overrides Sub Disconnect()
            SyncLock Me.mLock
                If Me.mPort IsNot Nothing Then
                    Me.mPort.Close()
                    Me.mPort = Nothing
                End If
                If Me.mClient IsNot Nothing Then
                    Me.mClient.Close()
                    Me.mClient = Nothing
                End If
            End SyncLock

        End Sub

        Public Overloads Overrides Function Send(ByVal Data() As Byte, ByVal Count As Integer) As Boolean
            Try
                Dim Client As System.Net.Sockets.TcpClient = Me.mClient
                If Client IsNot Nothing Then
                    Client.GetStream().Write(Data, 0, Count)
                    Return True
                End If

                Dim Port As System.IO.Ports.SerialPort = Me.mPort
                If Port Is Nothing Then Return False

                Port.Write(Data, 0, Count)
                Return True

            Catch ex As Exception
                Debug.WriteLine("SerialConnection.Send: " & ex.Message)

            End Try

            Return False

        End Function

        ''' <summary>
        ''' Sends the text as ASCII bytes.
        ''' </summary>
        Public Overloads Function Send(ByVal Text As String) As Boolean
            Dim Bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(Text)
            Return Me.Send(Bytes, Bytes.Length)

        End Function

    End Class

    ''' <summary>
    ''' Orders port names by their text and then by their trailing number, so COM2 comes before
    ''' COM10.
    ''' </summary>
    Public Class PortSorter
        Implements IComparer(Of String)

        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            Dim xName As String = x.TrimEnd("0123456789".ToCharArray())
            Dim yName As String = y.TrimEnd("0123456789".ToCharArray())

            Dim Result As Integer = String.Compare(xName, yName, StringComparison.OrdinalIgnoreCase)
            If Result <> 0 Then Return Result

            Dim xNumber As Long = 0
            Dim yNumber As Long = 0
            Long.TryParse(x.Substring(xName.Length), xNumber)
            Long.TryParse(y.Substring(yName.Length), yNumber)

            Result = xNumber.CompareTo(yNumber)
            If Result <> 0 Then Return Result

            Return String.CompareOrdinal(x, y)

        End Function

    End Class

End Namespace
