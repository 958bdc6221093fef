Namespace L400
    Public Class USBStatus
        Public InterfaceUp As Boolean
        Public LastConnection As UInt32
        Public CurrentNumberHostConnections As UInt16
        Public TotalNumberHostConnections As UInt16
        Public TotalBytesSent As UInt32
        Public TotalBytesReceived As UInt32

        ''' <summary>
        ''' Any exception thrown while Parse reads the response is swallowed here. Nothing therefore
        ''' means either an unsupported length or a failed read, and callers cannot tell which.
        ''' </summary>
        Friend Shared Function TryParse(ByVal Rsp As L400Response) As USBStatus
            Try
                Return Parse(Rsp)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' The layout is chosen by reply length. One byte holds the interface state only. Seventeen
        ''' bytes hold the full status at offsets 1, 5, 7, 9, 13 (4+2+2+4+4 bytes after the flag).
        ''' Any other length returns Nothing without throwing.
        ''' </summary>
        Friend Shared Function Parse(ByVal Rsp As L400Response) As USBStatus
            ' The instance is created before the length check so both known cases only fill
            ' fields; the Case Else branch discards it and Nothing is returned instead.
            Dim Status As New USBStatus
            Select Case Rsp.DataLength
                Case 1 'GetSetUsbInterfaceState
                    ' Any nonzero byte reads as True.
                    Status.InterfaceUp = Convert.ToBoolean(Rsp.Data(0))
                ' After the flag, the USB status fields come in the same order as the tail of a
                ' 39-byte Ethernet status, which sits 22 bytes further into that reply.
                Case 17 'USB Status
                    Status.InterfaceUp = Convert.ToBoolean(Rsp.Data(0))
                    Status.LastConnection = Rsp.GetUInt32(1)
                    Status.CurrentNumberHostConnections = Rsp.GetUInt16(5)
                    Status.TotalNumberHostConnections = Rsp.GetUInt16(7)
                    Status.TotalBytesSent = Rsp.GetUInt32(9)
                    Status.TotalBytesReceived = Rsp.GetUInt32(13)
                Case Else
                    Status = Nothing
            End Select

            Return Status
        End Function
    End Class

    ''' <summary>
    ''' Ethernet settings decoded from a single response. The four addresses stay as the raw UInt32
    ''' values from GetIPAdrs, and each String property formats its value again on every read.
    ''' </summary>
    Public Class EthernetConfig
        Public DHCPEnabled As Boolean
        Public IPAddress As UInt32
        Public NetworkMask As UInt32
        Public Gateway As UInt32
        Public DNS As UInt32

        Public ReadOnly Property IPAddressString() As String
            Get
                Return UInt32ToIPAddressString(IPAddress)
            End Get
        End Property
        Public ReadOnly Property NetworkMaskString() As String
            Get
                Return UInt32ToIPAddressString(NetworkMask)
            End Get
        End Property
        Public ReadOnly Property GatewayString() As String
            Get
                Return UInt32ToIPAddressString(Gateway)
            End Get
        End Property
        Public ReadOnly Property DNSString() As String
            Get
                Return UInt32ToIPAddressString(DNS)
            End Get
        End Property
        ''' <summary>
        ''' Wraps Parse so that any exception during reading yields Nothing instead of propagating
        ''' to the caller.
        ''' </summary>
        Friend Shared Function TryParse(ByVal Rsp As L400Response) As EthernetConfig
            Try
                Return Parse(Rsp)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function
        ''' <summary>
        ''' The layout is a 1-byte DHCP flag followed by four 4-byte addresses at offsets 1, 5, 9
        ''' and 13, 17 bytes in all.
        ''' </summary>
        Friend Shared Function Parse(ByVal Rsp As L400Response) As EthernetConfig
            ' No length is checked here. Bytes past offset 16 are ignored, and a short reply fails
            ' only if the getters throw, which TryParse turns into Nothing.
            Dim Config As New EthernetConfig
            Config.DHCPEnabled = Rsp.GetBoolean(0)
            Config.IPAddress = Rsp.GetIPAdrs(1)
            Config.NetworkMask = Rsp.GetIPAdrs(5)
            Config.Gateway = Rsp.GetIPAdrs(9)
            Config.DNS = Rsp.GetIPAdrs(13)
            Return Config
        End Function
        ''' <summary>
        ''' BitConverter.GetBytes emits bytes in the machine's byte order, so on a little-endian
        ''' host the lowest byte comes first. For example, &amp;H0100A8C0 gives the bytes 192, 168,
        ''' 0, 1, which decimal formatting joined by dots shows as 192.168.0.1. The text therefore
        ''' depends on how GetIPAdrs packed the bytes.
        ''' </summary>
        Private Shared Function UInt32ToIPAddressString(ByVal Value As UInt32) As String
            Return RenleTro.Utility.ArrayEx.AsString(BitConverter.GetBytes(Value), "D", ".")
        End Function
    End Class
    ''' <summary>
    ''' Ethernet interface status. For 1- and 7-byte replies the address and counter fields keep
    ''' their default of zero, so a zero there can also mean the value was not reported.
    ''' </summary>
    Public Class EthernetStatus
        ''' <summary>
        ''' Six zero bytes are kept by default, so a one-byte reply still leaves a valid MAC array
        ''' rather than Nothing.
        ''' </summary>
        Public MACAddress() As Byte = New Byte(5) {}
        Public InterfaceUp As Boolean
        Public IPAddress As UInt32
        Public NetworkMask As UInt32
        Public Gateway As UInt32
        Public DNS As UInt32
        Public LastConnection As UInt32
        Public CurrentNumberHostConnections As UInt16
        Public TotalNumberHostConnections As UInt16
        Public TotalBytesSent As UInt32
        Public TotalBytesReceived As UInt32

        Public ReadOnly Property IPAddressString() As String
            Get
                Return UInt32ToIPAddressString(IPAddress)
            End Get
        End Property
        Public ReadOnly Property NetworkMaskString() As String
            Get
                Return UInt32ToIPAddressString(NetworkMask)
            End Get
        End Property
        Public ReadOnly Property GatewayString() As String
            Get
                Return UInt32ToIPAddressString(Gateway)
            End Get
        End Property
        Public ReadOnly Property DNSString() As String
            Get
                Return UInt32ToIPAddressString(DNS)
            End Get
        End Property

        ''' <summary>
        ''' Same pattern as the other TryParse methods: any exception from Parse becomes Nothing,
        ''' and a Nothing from Parse passes through unchanged.
        ''' </summary>
        Friend Shared Function TryParse(ByVal Rsp As L400Response) As EthernetStatus
            Try
                Return Parse(Rsp)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function
        Friend Shared Function Parse(ByVal Rsp As L400Response) As EthernetStatus
            Dim Status As New EthernetStatus
            ' There are three accepted lengths. 1 byte holds the state only. 7 bytes hold the MAC
            ' plus the state. 39 bytes hold the full status: 6 + 1 + 4×4 addresses + 4 + 2 + 2 + 4
            ' + 4. Any other length returns Nothing.
            Select Case Rsp.DataLength
                Case 1 'GetSetEthernetInterfaceState
                    Status.InterfaceUp = Rsp.GetBoolean(0)
                ' The 7-byte and 39-byte layouts share the same MAC-plus-state prefix; the longer
                ' reply only appends fields after offset 6.
                Case 7
                    ' The assignment replaces the default six-byte array with whatever array
                    ' GetBytes returns rather than copying into the existing one.
                    Status.MACAddress = Rsp.GetBytes(0, 6)
                    Status.InterfaceUp = Rsp.GetBoolean(6)
                Case 39
                    Status.MACAddress = Rsp.GetBytes(0, 6)
                    Status.InterfaceUp = Rsp.GetBoolean(6)

                    ' Four addresses of four bytes each fill offsets 7 through 22.
                    Status.IPAddress = Rsp.GetIPAdrs(7)
                    Status.NetworkMask = Rsp.GetIPAdrs(11)
                    Status.Gateway = Rsp.GetIPAdrs(15)
                    Status.DNS = Rsp.GetIPAdrs(19)
                    ' From here on, the layout matches the 17-byte USB status after its flag,
                    ' shifted by 22 bytes (6 MAC bytes plus 16 address bytes). LastConnection sits
                    ' at 23 rather than 1, and the byte counters sit at 31 and 35 rather than 9
                    ' and 13.
                    Status.LastConnection = Rsp.GetUInt32(23)
                    Status.CurrentNumberHostConnections = Rsp.GetUInt16(27)
                    Status.TotalNumberHostConnections = Rsp.GetUInt16(29)
                    Status.TotalBytesSent = Rsp.GetUInt32(31)
                    Status.TotalBytesReceived = Rsp.GetUInt32(35)
                Case Else
                    Status = Nothing
            End Select
            Return Status
        End Function

        ''' <summary>
        ''' This follows the same byte-order rule as EthernetConfig.UInt32ToIPAddressString.
        ''' </summary>
        Private Shared Function UInt32ToIPAddressString(ByVal Value As UInt32) As String
            Return RenleTro.Utility.ArrayEx.AsString(BitConverter.GetBytes(Value), "D", ".")
        End Function
    End Class
End Namespace
