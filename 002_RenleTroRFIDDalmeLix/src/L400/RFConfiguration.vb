' Holds the RF setting as a tag type, emit and receive channel masks, and output power. It has
' defaults, a copy constructor and a parser for a reader response. Parse reads fixed byte offsets
' instead of a running pointer.
Namespace L400

Public Class RFConfiguration
    Public RFTagType As TagType         'The memory tags to be read/written
    Public EmitChannelMask As UInt32
    Public RcvChannelMask As UInt32
    Public OutPutPower_mW As UInt16     'Positive Integer, measured in milli-Watts (max power is 1000 mW)
    ''' <summary>
    ''' The defaults are an ISO15693 tag type, a channel mask of 1 for both emit and receive, and
    ''' 1000 mW.
    ''' </summary>
    Public Sub New()
        RFTagType = TagType.ISO15693
        EmitChannelMask = 1UI
        RcvChannelMask = 1UI
        OutPutPower_mW = 1000US
    End Sub

    ''' <summary>
    ''' Copies each field from RFConfig, so passing Nothing throws a NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal RFConfig As RFConfiguration)
        RFTagType = RFConfig.RFTagType
        EmitChannelMask = RFConfig.EmitChannelMask
        RcvChannelMask = RFConfig.RcvChannelMask
        OutPutPower_mW = RFConfig.OutPutPower_mW
    End Sub

    Public Sub New(ByVal RFTagType As TagType, ByVal EmittingChannelMask As UInt32, ByVal ReceivingChannelMask As UInt32, ByVal OutPutPower_mW As UInt16)

        Me.RFTagType = RFTagType
        Me.EmitChannelMask = EmittingChannelMask
        Me.RcvChannelMask = ReceivingChannelMask
        Me.OutPutPower_mW = OutPutPower_mW
    End Sub

    Friend Shared Function TryParse(ByVal Rsp As L400Response) As RFConfiguration
        Try
            Return RFConfiguration.Parse(Rsp)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same offsets as the MuxPattern layout: type at 0, masks at 1 and 5, and power at
    ''' 13. Bytes 9 to 12, the phase shift mask there, are skipped.
    ''' </summary>
    Friend Shared Function Parse(ByVal Rsp As L400Response) As RFConfiguration
        Dim NewRF As New RFConfiguration
        NewRF.RFTagType = CType(Rsp.GetUInt8(0), TagType)
        NewRF.EmitChannelMask = Rsp.GetUInt32(1)
        NewRF.RcvChannelMask = Rsp.GetUInt32(5)
        NewRF.OutPutPower_mW = Rsp.GetUInt16(13)
        Return NewRF
    End Function
End Class
End Namespace
