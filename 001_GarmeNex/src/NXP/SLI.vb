Imports RenleTro.RFID.ISO15693

Namespace Global.RenleTro.RFID.NXP

    ''' <summary>
    ''' NXP ICODE SLI custom commands, built as ISO 15693 requests for a reader to send.
    ''' </summary>
    Public Class SLI

        Private Const SET_EAS As Byte = &HA2
        Private Const NXP_MANUFACTURER_CODE As Byte = &H4

        ''' <summary>
        ''' Addressed SET EAS for the tag with this UID: [manufacturer code][UID, least significant
        ''' byte first].
        ''' </summary>
        Public Shared Function BuildSetEAS(ByVal UID As ULong) As ISO15693Command
            Dim Cmd As New ISO15693Command(RequestFlags.HighDataRate Or RequestFlags.AddressMode, CType(SET_EAS, CommandId))
            Dim Data As New List(Of Byte)
            Data.Add(NXP_MANUFACTURER_CODE)
            Data.AddRange(BitConverter.GetBytes(UID))
            If Not BitConverter.IsLittleEndian Then Data.Reverse(1, 8)
            Cmd.SetData(Data.ToArray())
            Return Cmd
        End Function

        ''' <summary>
        ''' True when the tag confirmed the EAS bit. ErrorCode gets the tag's ISO error code, 0 on
        ''' success; a missing reply gives False with ErrorCode unchanged.
        ''' </summary>
        Public Shared Function ParseSetEAS(ByVal Response As ISO15693Response, ByRef ErrorCode As Byte) As Boolean
            If Response Is Nothing Then Return False
            ErrorCode = Response.ErrId
            Return Not Response.IsError
        End Function

    End Class

End Namespace
