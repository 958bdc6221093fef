' Decodes a serial status response at fixed offsets into the baud rate, last connection value,
' host connection counts and byte totals. TryParse returns Nothing on any failure.
Namespace L400

Public Class SerialStatus
    Public CurrentBaudRate As BaudRates
    Public LastConnection As UInt32
    Public CurrentNumberHostConnections As UInt16
    Public TotalNumberHostConnections As UInt16
    Public TotalBytesSent As UInt32
    Public TotalBytesReceived As UInt32

    Friend Shared Function TryParse(ByVal Rsp As L400Response) As SerialStatus
        Try
            Return SerialStatus.Parse(Rsp)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The layout is byte 0 for the baud rate, then 4+2+2+4+4 bytes at offsets 1, 5, 7, 9 and 13. A
    ''' response shorter than 17 bytes fails here, and TryParse then returns Nothing.
    ''' </summary>
    Friend Shared Function Parse(ByVal Rsp As L400Response) As SerialStatus
        Dim NewSerialStatus As New SerialStatus
        NewSerialStatus.CurrentBaudRate = CType(Rsp.Data(0), BaudRates)
        NewSerialStatus.LastConnection = Rsp.GetUInt32(1)
        NewSerialStatus.CurrentNumberHostConnections = Rsp.GetUInt16(5)
        NewSerialStatus.TotalNumberHostConnections = Rsp.GetUInt16(7)
        NewSerialStatus.TotalBytesSent = Rsp.GetUInt32(9)
        NewSerialStatus.TotalBytesReceived = Rsp.GetUInt32(13)
        Return NewSerialStatus
    End Function
End Class

End Namespace
