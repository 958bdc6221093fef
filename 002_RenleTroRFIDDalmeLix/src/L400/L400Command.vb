' Represents a command sent to the reader, built on the shared payload type. The command id is
' kept in the payload id field. The data comes either as a raw byte array or as one value added
' with AppendData. Each constructor sets the id first and then fills the data.
Namespace L400
    Friend Class L400Command
        Inherits StxNGPayload

        Public Sub New(ByVal Payload As StxNGPayload)
            MyBase.New(Payload)
        End Sub

        Public Sub New(ByVal CmdId As CommandId)
            Me.CmdId = CmdId
        End Sub

        Public Sub New(ByVal CmdId As CommandId, ByVal Data() As Byte)
            Me.CmdId = CmdId
            SetData(Data)
        End Sub

        Public Sub New(ByVal CmdId As CommandId, ByVal Data As Boolean)
            Me.CmdId = CmdId
            AppendData(Data)
        End Sub

        Public Sub New(ByVal CmdId As CommandId, ByVal Data As Byte)
            Me.CmdId = CmdId
            AppendData(Data)
        End Sub

        Public Sub New(ByVal CmdId As CommandId, ByVal Data As UInt16)
            Me.CmdId = CmdId
            AppendData(Data)
        End Sub

        Public Sub New(ByVal CmdId As CommandId, ByVal Data As UInt32)
            Me.CmdId = CmdId
            AppendData(Data)
        End Sub

        Public Property CmdId() As CommandId
            Get
                Return CType(mPayloadId, CommandId)
            End Get
            Set(ByVal value As CommandId)
                ' L400Response.IsError reads any id above 7FFFh as an error code, so a command id
                ' must stay in the lower half of the 16-bit range; for example, 8001h throws here.
                If value > &H7FFF Then
                    Throw New System.ArgumentOutOfRangeException("CmdId", value, "CmdId must be between 0000h and 7FFFh")
                End If
                mPayloadId = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' The id is shown through Misc.CommandIdToString, which can merge a shared Get/Set
            ' name, and the data bytes follow as two-digit hex separated by spaces.
            Return String.Format("{0}: {1}", Misc.CommandIdToString(CmdId), RenleTro.Utility.ArrayEx.AsString(mData, "X2", " "))
        End Function
    End Class
End Namespace
