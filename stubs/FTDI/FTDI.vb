' Stand-in for RenleTro.FTDI, the wrapper of the FTDI USB driver (D2XX) through which the program
' finds and opens its S002 reader. There is no USB device here: the device list always holds one
' simulated S002 reader (ID &H0403A628, serial number SIM-S002), and opening it opens a TCP link
' to the reader simulator (stubs/ReaderSim).
'
' The simulator's address comes from the environment:
'   FTDI_SIM_HOST   host name or address, default 127.0.0.1
'   FTDI_SIM_PORT   TCP port, default 4002

Imports RenleTro.Communications

Public Class FTDI

    ''' <summary>
    ''' One attached device: ID is the USB vendor ID in the high word and the product ID in the
    ''' low word.
    ''' </summary>
    Public Class DeviceInfo
        Public ID As Integer
        Public SerialNumber As String
    End Class

    Public Enum StatusCode
        OK
    End Enum

End Class

Public Enum Data_Bits
    Bits8
End Enum

Public Enum Parity
    ParityNone
End Enum

Public Enum Stop_Bits
    OneStop
End Enum

Public Class FTDIUSBPort

    Public Const SIM_DEVICE_ID As Integer = &H403A628
    Public Const SIM_SERIAL_NUMBER As String = "SIM-S002"

    ''' <summary>
    ''' Fills Devices with the attached devices: here always the simulated S002 reader. Returns
    ''' True with Status OK.
    ''' </summary>
    Public Shared Function GetDeviceList(ByRef Devices As List(Of FTDI.DeviceInfo), ByRef Status As FTDI.StatusCode) As Boolean
        Dim Reader As New FTDI.DeviceInfo()
        Reader.ID = SIM_DEVICE_ID
        Reader.SerialNumber = SIM_SERIAL_NUMBER

        Devices = New List(Of FTDI.DeviceInfo)
        Devices.Add(Reader)
        Status = FTDI.StatusCode.OK
        Return True
    End Function

End Class

''' <summary>
''' The link to the device with the given serial number. For the simulated reader it is a TCP link
''' to the reader simulator; the line settings (baud rate, data bits, parity, stop bits) do not
''' apply to it and are ignored. Connect fails for any other serial number, as no such device is
''' attached.
''' </summary>
Public Class FTDIUSBConnection
    Inherits EthernetConnection

    Public Const HOST_VARIABLE As String = "FTDI_SIM_HOST"
    Public Const PORT_VARIABLE As String = "FTDI_SIM_PORT"
    Public Const DEFAULT_HOST As String = "127.0.0.1"
    Public Const DEFAULT_PORT As Integer = 4002

    Private mSerialNumber As String

    Public Sub New(ByVal SerialNumber As String, ByVal BaudRate As Integer, ByVal DataBits As Data_Bits, ByVal Parity As Parity, ByVal StopBits As Stop_Bits)
        MyBase.New(SimHost(), SimPort())
        mSerialNumber = SerialNumber
    End Sub

    Public Overrides Function Connect() As Boolean
        If mSerialNumber <> FTDIUSBPort.SIM_SERIAL_NUMBER Then
            Return False
        End If
        Return MyBase.Connect()
    End Function

    Private Shared Function SimHost() As String
        Dim Host As String = Environment.GetEnvironmentVariable(HOST_VARIABLE)
        If String.IsNullOrEmpty(Host) Then
            Host = DEFAULT_HOST
        End If
        Return Host
    End Function

    Private Shared Function SimPort() As Integer
        Dim Port As Integer
        If Not Integer.TryParse(Environment.GetEnvironmentVariable(PORT_VARIABLE), Port) Then
            Port = DEFAULT_PORT
        End If
        Return Port
    End Function

End Class
