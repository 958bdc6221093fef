' Builds outgoing reader command frames on the StxE2Frame base, either by wrapping an existing
' frame or by creating a not-addressed frame. In a new frame, the frame id carries the command id
' and the data holds the payload. ToString renders the command name followed by the hex data bytes
' for display.
Imports RenleTro.Utility

Namespace Px
    Friend Class PxCommand
        Inherits StxE2Frame

        Private Const COMMAND_FRAME_TYPE As StxE2Frame.StxE2FrameType = StxE2Frame.StxE2FrameType.NOTADDRESSED

        Public Sub New(ByVal Frame As StxE2Frame)
            MyBase.New(Frame)
        End Sub
        Public Sub New(ByVal CmdId As CommandId)
            MyBase.New(COMMAND_FRAME_TYPE)
            Me.CmdId = CmdId
        End Sub
        Public Sub New(ByVal CmdId As CommandId, ByVal Data() As Byte)
            MyBase.New(COMMAND_FRAME_TYPE)
            Me.CmdId = CmdId
            MyBase.SetData(Data)
        End Sub

        Public Property CmdId() As CommandId
            Get
                Return CType(MyBase.mFrameId, CommandId)
            End Get
            Set(ByVal value As CommandId)
                ' PxResponse.IsError treats frame ids above 7Fh as error replies, so a command id
                ' must stay within 00h–7Fh. The check runs before the base field is written, so a
                ' rejected value leaves the old id in place.
                If CType(value, Byte) > &H7FUI Then
                    Throw New ArgumentOutOfRangeException("CmdId", value, "CmdId must be between 00h and 7Fh")
                End If
                MyBase.mFrameId = CType(value, Byte)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Dim Result As String = PxSupport.CommandIdToString(CType(Me.CmdId, Byte)) & ": "
            If MyBase.mData IsNot Nothing Then
                For Each dataBlock() As Byte In MyBase.mData
                    Result = Result & dataBlock.AsString("X2", " ")
                Next
            End If
            Return Result
        End Function
    End Class
End Namespace
