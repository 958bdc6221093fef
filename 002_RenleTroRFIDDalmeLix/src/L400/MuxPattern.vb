Namespace L400

''' <summary>
''' One multiplexing pattern. Patterns are added to the reader in array order.
''' </summary>
Public Class MuxPattern
    Public RFTagType As TagType            'The memory tags to be read/written
    Public EmitChannelMask As UInt32
    Public RcvChannelMask As UInt32
    Public PhaseShiftMask As UInt32
    Public OutPutPower_mW As UInt16        'Positive Integer, measured in milli-Watts (max power is 1000 mW)
    Public MaxTime_ms As UInt16            'Max Time for Mux to Run
    Public MaxRounds As UInt16             'Max Multiplexing Rounds

    Friend Shared Function TryParse(ByVal Rsp As L400Response) As MuxPattern
        Try
            Return MuxPattern.Parse(Rsp)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fixed offsets: type at 0, three 32-bit masks at 1, 5 and 9, then power at 13, time at 15 and
    ''' rounds at 17. The reply needs at least 19 bytes.
    ''' </summary>
    Friend Shared Function Parse(ByVal Rsp As L400Response) As MuxPattern
        Dim NewMux As New MuxPattern
        NewMux.RFTagType = CType(Rsp.GetUInt8(0), TagType)
        NewMux.EmitChannelMask = Rsp.GetUInt32(1)
        NewMux.RcvChannelMask = Rsp.GetUInt32(5)
        NewMux.PhaseShiftMask = Rsp.GetUInt32(9)
        NewMux.OutPutPower_mW = Rsp.GetUInt16(13)
        NewMux.MaxTime_ms = Rsp.GetUInt16(15)
        NewMux.MaxRounds = Rsp.GetUInt16(17)
        Return NewMux
    End Function

End Class

End Namespace
