' Decodes a channel status response into public fields, where a leading 16-bit mask says which
' groups of values follow. Parse reads each present group in order using one shared Pointer.
' TryParse turns any exception from Parse into Nothing.
Namespace L400

Public Class ChannelStatus
    Public StatusMask As UInt16
    Public OperatingTemp As SByte
    Public TempWarning As Boolean
    Public AntennaTuning As Byte
    Public DetuningWarning As Boolean
    Public AmplifierVoltage_mV As UInt16
    Public AmplifierCurrent_mA As UInt16
    Public AmpPowerConsumptionWarning As Boolean
    Public NoiseLevelI As Byte
    Public NoiseLevelQ As Byte
    Public ReadCount As UInt32
    Public WriteCount As UInt32

    ''' <summary>
    ''' Returns Nothing, not an exception, when Parse fails, so callers must check for Nothing
    ''' before using the result.
    ''' </summary>
    Friend Shared Function TryParse(ByVal Rsp As L400Response) As ChannelStatus
        Try
            Return ChannelStatus.Parse(Rsp)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Friend Shared Function Parse(ByVal Rsp As L400Response) As ChannelStatus
        Dim NewChannelStatus As New ChannelStatus

        Dim StatusMask As UInt16
        ' The same Pointer is handed to every Parse call in sequence, so the order of the blocks
        ' below must match the order of groups in the response.
        Dim Pointer As Integer = 0

        StatusMask = Rsp.ParseUInt16(Pointer)
        NewChannelStatus.StatusMask = StatusMask

        ' A group whose bit is clear is not read, and its fields keep their defaults of zero or
        ' False. For example, mask &H14 reads only the amplifier values and then the read and
        ' write counters.
        If (StatusMask And &H1) <> 0 Then
            NewChannelStatus.OperatingTemp = Rsp.ParseInt8(Pointer)
            NewChannelStatus.TempWarning = Rsp.ParseBoolean(Pointer)
        End If

        If (StatusMask And &H2) <> 0 Then
            NewChannelStatus.AntennaTuning = Rsp.ParseUInt8(Pointer)
            NewChannelStatus.DetuningWarning = Rsp.ParseBoolean(Pointer)
        End If

        If (StatusMask And &H4) <> 0 Then
            NewChannelStatus.AmplifierVoltage_mV = Rsp.ParseUInt16(Pointer)
            NewChannelStatus.AmplifierCurrent_mA = Rsp.ParseUInt16(Pointer)
            NewChannelStatus.AmpPowerConsumptionWarning = Rsp.ParseBoolean(Pointer)
        End If

        If (StatusMask And &H8) <> 0 Then
            NewChannelStatus.NoiseLevelI = Rsp.ParseUInt8(Pointer)
            NewChannelStatus.NoiseLevelQ = Rsp.ParseUInt8(Pointer)
        End If

        If (StatusMask And &H10) <> 0 Then
            NewChannelStatus.ReadCount = Rsp.ParseUInt32(Pointer)
            NewChannelStatus.WriteCount = Rsp.ParseUInt32(Pointer)
        End If

        Return NewChannelStatus
    End Function
End Class

End Namespace
